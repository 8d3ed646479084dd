Imports System.IO
Imports System.Threading
Imports FenviNor
Imports ElvaRia.Upload.Components.Controller.Database

Namespace ElvaRia.Upload.Components.Net.Upload

    Public Enum RecordTypes As Integer
        coverImages = 0
        thumbnailImages = 1
        resources = 2
    End Enum

    ''' <summary>
    ''' A failure to upload one kind of file of a record.
    ''' </summary>
    Public Class LibraryRecordException
        Inherits ApplicationException

        Public Sub New(ByVal recordType As RecordTypes, ByVal recordId As Integer, ByVal innerException As Exception)
            MyBase.New(String.Format("Failed to upload {0} of record {1}.", recordType, recordId), innerException)
            Me.RecordType = recordType
            Me.RecordId = recordId
        End Sub

        Public ReadOnly Property RecordType As RecordTypes
        Public ReadOnly Property RecordId As Integer
    End Class

    ''' <summary>
    ''' Uploads files of the record registered as the ClkPackage service, each under its
    ''' checksum, and raises ProcessAborted with a LibraryRecordException on failure.
    ''' </summary>
    Public MustInherit Class RecordFileUploaderBase
        Implements IDisposable

        Protected ReadOnly services As IServiceProvider
        Private worker As Thread

        Public Event ProcessStarted As EventHandler
        Public Event ProcessCompleted As EventHandler
        Public Event ProcessAborted(ByVal sender As Object, ByVal e As ProcessAbortedEventArgs)

        Protected Sub New(ByVal provider As IServiceProvider)
            services = provider
        End Sub

        Protected MustOverride ReadOnly Property RecordType As RecordTypes
        Protected MustOverride Function GetFiles(ByVal package As ClkPackage) As IEnumerable(Of ClkPackage.AttachedFile)

        ''' <summary>
        ''' Uploads on a new thread; with wait the call returns once it has ended.
        ''' </summary>
        Public Sub Start(ByVal wait As Boolean)
            worker = New Thread(AddressOf Process) With {.IsBackground = True}
            worker.Start()
            If wait Then worker.Join()
        End Sub

        Private Sub Process()
            Dim package = services.GetService(Of ClkPackage)()
            RaiseEvent ProcessStarted(Me, EventArgs.Empty)
            Try
                Dim syncManager = services.GetService(Of FileSyncManager)()
                Using uploader As New Net.AzureNonVideoDataUploader(services)
                    Dim failure As Exception = Nothing
                    AddHandler uploader.ProcedureAborted, Sub(s, e) failure = TryCast(e, CvEventArgs)?.Exception
                    For Each file In GetFiles(package).Where(Function(f) f IsNot Nothing AndAlso Not String.IsNullOrEmpty(f.Checksum))
                        If syncManager IsNot Nothing AndAlso syncManager.IsDataSync(file.Checksum, False, DataLocations.Original) Then Continue For
                        Dim filePath = file.Extract()
                        uploader.Run(file.Checksum.ToUpperInvariant() & Path.GetExtension(filePath), filePath, RecordType.ToString().ToLowerInvariant())
                        If failure IsNot Nothing Then Throw failure
                        syncManager?.SaveDataSyncInfoToXml(file.Checksum, DataLocations.Original)
                    Next
                End Using
                RaiseEvent ProcessCompleted(Me, EventArgs.Empty)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                RaiseEvent ProcessAborted(Me, New ProcessAbortedEventArgs(New LibraryRecordException(RecordType, If(package Is Nothing, 0, package.ID), ex)))
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If worker IsNot Nothing AndAlso worker.IsAlive Then worker.Abort()
        End Sub
    End Class

    Public Class RecordCoverImageUploader
        Inherits RecordFileUploaderBase

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Protected Overrides ReadOnly Property RecordType As RecordTypes = RecordTypes.coverImages

        Protected Overrides Function GetFiles(ByVal package As ClkPackage) As IEnumerable(Of ClkPackage.AttachedFile)
            Return {package.CoverImage}
        End Function
    End Class

    Public Class RecordThumbnailImageUploader
        Inherits RecordFileUploaderBase

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Protected Overrides ReadOnly Property RecordType As RecordTypes = RecordTypes.thumbnailImages

        Protected Overrides Function GetFiles(ByVal package As ClkPackage) As IEnumerable(Of ClkPackage.AttachedFile)
            Return package.Chapters.Select(Function(c) c.Thumbnail)
        End Function
    End Class

    Public Class RecordResourceUploader
        Inherits RecordFileUploaderBase

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Protected Overrides ReadOnly Property RecordType As RecordTypes = RecordTypes.resources

        Protected Overrides Function GetFiles(ByVal package As ClkPackage) As IEnumerable(Of ClkPackage.AttachedFile)
            Return package.Resources.Cast(Of ClkPackage.AttachedFile)()
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Net.Upload.Subtitles

    ''' <summary>
    ''' Sends chapter subtitles of online videos to the Home API. What was sent is kept in the
    ''' data store (key "Subtitle:&lt;video id&gt;" = the subtitle checksums), so only new or
    ''' changed subtitles are sent.
    ''' </summary>
    Public Class SubtitleUploader
        Private ReadOnly crmId As Integer
        Private ReadOnly client As ElvaRia.Library.Api.Client.Interfaces.IHomeApiClient
        Private ReadOnly store As DataStore.IDataStore

        Public Sub New(ByVal crmId As Integer, ByVal client As ElvaRia.Library.Api.Client.Interfaces.IHomeApiClient, ByVal store As DataStore.IDataStore)
            Me.crmId = crmId
            Me.client = client
            Me.store = store
        End Sub

        Private Shared Function StoreKey(ByVal video As ElvaRia.Data.Local.Models.CvVideo) As String
            Return "Subtitle:" & video.ID
        End Function

        Private Shared Function Stamp(ByVal video As ElvaRia.Data.Local.Models.CvVideo) As String
            Return String.Join("|", video.Subtitles.Select(Function(s) s.Checksum))
        End Function

        Public Function GetSubtitlePendingVideos(ByVal videos As List(Of ElvaRia.Data.Local.Models.CvVideo)) As List(Of ElvaRia.Data.Local.Models.CvVideo)
            Return videos.Where(Function(v) v.Subtitles.Count > 0 AndAlso store.Get(Of String)(StoreKey(v)) <> Stamp(v)).ToList()
        End Function

        Public Sub Upload(ByVal video As ElvaRia.Data.Local.Models.CvVideo)
            For Each subtitle In video.Subtitles
                client.UploadSubtitle(crmId, video.VideoGuid, subtitle.ChapterNumber, File.ReadAllText(subtitle.FilePath))
            Next
            store.Set(StoreKey(video), Stamp(video))
        End Sub
    End Class

End Namespace
