' Runs one pass that fetches online links for licensed records that are not yet synced. The
' constructor fills this host's service container with the user, calculator, proxy, admin and sync
' managers that later lookups resolve from it. Run loads the licensed unsync list and sorts it.
' For each record it syncs the record with the remote database and, if that yields a record Guid,
' asks CvDataSyncController to create its links. Repeated network failures end the pass early, and
' the last sync time is written only after a pass finishes.
Imports System.Net
Imports System.Threading

Imports ElvaRia.Data.Local
Imports ElvaRia.Data.Local.Controllers
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Data.Sync
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Components.Net
Imports FenviNor

Namespace Controller.LicensedRecordManagement
    Friend Class CvLicensedRecordControllerHost
        Inherits CvProcessControllerHost


        ''' <summary>
        ''' Number of WebExceptions in a row after which GetLinksForVideos cancels the pass.
        ''' </summary>
        Private Const MAX_NUMBER_SYNC_TRY As Integer = 5


        Private syncData As New SyncData()
        ''' <summary>
        ''' Location passed to CreateRecordLinks for every record.
        ''' </summary>
        Private location As DataLocations = DataLocations.Australia


#Region " Public Methods "
        ''' <summary>
        ''' CvHomeCalculator is built from the CvHomeUser registered first. That user's proxy is
        ''' registered as IWebProxy only when it is not Nothing, while CvHomeAdmin receives it
        ''' either way. The sync managers and controller all take this host as their provider.
        ''' </summary>
        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(parentProvider)

            Dim hdlCvHomeUser As New CvHomeUser

            Me.services.AddService(GetType(CvHomeUser), hdlCvHomeUser)

            Dim hdlCvCalculator As New CvHomeCalculator(hdlCvHomeUser)

            Me.services.AddService(GetType(CvHomeCalculator), hdlCvCalculator)

            Dim hdlWebProxy As IWebProxy = hdlCvHomeUser.Proxy

            If hdlWebProxy IsNot Nothing Then
                Me.services.AddService(GetType(IWebProxy), hdlWebProxy)
            End If

            Dim hdlHomeAdmin As New CvHomeAdmin With {
                .Proxy = hdlWebProxy
            }

            Me.services.AddService(GetType(CvHomeAdmin), hdlHomeAdmin)

            Dim hdlRecordSyncManager As New RecordSyncManager(Me)

            Me.services.AddService(GetType(RecordSyncManager), hdlRecordSyncManager)

            Dim hdlFileSyncManager As New FileSyncManager(Me)

            Me.services.AddService(GetType(FileSyncManager), hdlFileSyncManager)

            Dim hdlDataSyncController As New CvDataSyncController(Me)

            Me.services.AddService(GetType(CvDataSyncController), hdlDataSyncController)
        End Sub
#End Region

#Region " Protected Methods "
        ''' <summary>
        ''' Raises ProcedureStarted, processes the list, raises ProcedureFinished and then records
        ''' the sync time. Any exception raises ProcedureAborted instead and skips the timestamp.
        ''' ThreadAbortException is rethrown after that, and other exceptions are logged.
        ''' </summary>
        Protected Overrides Sub Run()
            Try
                Me.OnProcedureStarted(EventArgs.Empty)

                Dim library As List(Of CvdbRecord) = Nothing

                Using dataSource As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)

                    dataSource.LoadAllLibraryVideos()

                    Dim unsyncVideos As Dictionary(Of Integer, CvdbRecord) = dataSource.GetLicensedUnsyncVideoList()

                    ' The sorted list is taken before the data source is disposed; each record
                    ' later opens its own data source in GetLinksForVideo.
                    library = dataSource.SortRecordList(Of CvCategory, CvdbRecord)(unsyncVideos)
                End Using

                If library IsNot Nothing AndAlso library.Count > 0 Then
                    Me.GetLinksForVideos(library)
                End If

                OnProcedureFinished(EventArgs.Empty)

                syncData.WriteLastSyncDateTimeUTC(DateTime.UtcNow)
            Catch ex As ThreadAbortException
                OnProcedureAborted(New CvEventArgs(Nothing, ex))

                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{1ACC96E5-78F8-4583-957A-FA24BA77CF12}")

                OnProcedureAborted(New CvEventArgs(Nothing, ex))
            End Try
        End Sub
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' count tracks WebExceptions in a row: a success resets it, and other exceptions leave it
        ''' unchanged. It is checked before each record, so five failures on records 1 to 5 cancel
        ''' the pass at record 6 without trying it, while failures on the last five records end the
        ''' loop normally. The OperationCanceledException reaches Run, which logs it and raises
        ''' ProcedureAborted.
        ''' </summary>
        Private Sub GetLinksForVideos(ByVal videoList As List(Of CvdbRecord))
            If videoList IsNot Nothing AndAlso videoList.Count > 0 Then
                Dim count As Integer = 0

                For Each video In videoList
                    Try
                        If count >= MAX_NUMBER_SYNC_TRY Then
                            Throw New OperationCanceledException("Max number of Try reached. Licensed record link generation process is stopping.")
                        End If

                        Me.GetLinksForVideo(video.ID)

                        count = 0
                    Catch ex As ThreadAbortException
                        Throw
                    Catch ex As OperationCanceledException
                        Throw
                    Catch ex As WebException
                        ServiceLog.RecordMessage(ex, Nothing, "{28725EA1-5184-4DD4-BB8A-7B24FC1BD0F5}")

                        count += 1
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, Nothing, "{AB088A71-DA07-4E4C-A402-393AE96CE213}")
                    End Try
                Next
            End If
        End Sub

        ''' <summary>
        ''' Loads this record's content, then requests links only when the sync returns a non-empty
        ''' Guid. A False result from CreateRecordLinks is logged, and the loop goes on to the next
        ''' record.
        ''' </summary>
        Private Sub GetLinksForVideo(ByVal id As Integer)
            Dim recordUid As Guid = Guid.Empty

            Using datasource As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                datasource.LoadRecordContent(id)

                recordUid = Me.TrySyncRecord_Std(id, datasource)

                If recordUid <> Guid.Empty Then
                    Dim hdlCvDataSyncController As CvDataSyncController = Me.GetService(Of CvDataSyncController)()

                    If Not hdlCvDataSyncController.CreateRecordLinks(datasource, id, False, Me.location) Then
                        ServiceLog.RecordMessage(Nothing, String.Format("Unable to retrieve the Online link for the licensed content. Record ID: {0}", id), "{CDBAAFC8-F80E-49FD-9EF8-AA74759914C1}")
                    End If
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Resolves the sync controller from this host's services and passes False as the retry
        ''' flag; a result of Guid.Empty means no links are requested.
        ''' </summary>
        Private Function TrySyncRecord_Std(ByVal recordId As Integer, ByVal datasource As DirectLibraryOnlineServiceDataSource) As Guid
            Dim hdlDataSyncController As CvDataSyncController = Me.GetService(Of CvDataSyncController)()
            Dim retryFlag As Boolean = False

            Return hdlDataSyncController.SyncRecordWithRemoteDatabase(datasource, recordId, retryFlag)
        End Function
#End Region

    End Class

End Namespace
