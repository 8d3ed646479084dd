' Uploads pending subtitles for videos that are already synced online, using the same host,
' schedule and controller layout as the service's other jobs. CvSubtitleUpdateHost builds the
' controller and a schedule configuration whose start and stop delegates guard it with an access
' token, then hands both to an invoker host. CvSubtitleChangeMonitor lets a sync start at most
' once per minute, whatever changed. CvSubtitleUpdateControllerHost registers its services in its
' constructor and derives the customer id from the home user name. Its Run finds videos with
' pending subtitles and uploads them one by one, reporting through start, abort and finish events.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Log
Imports System.Threading
Imports ElvaRia.Library.Api.Client.Controllers.Factories
Imports ElvaRia.Library.Api.Client.Interfaces
Imports ElvaRia.Upload.Components.Net.Upload
Imports ElvaRia.Upload.Data.Local
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Components.DataStore
Imports ElvaRia.Upload.Components.DataStore.Models
Imports ElvaRia.Upload.Components.Net.Upload.Subtitles
Imports ElvaRia.Upload.Data.Local.Models
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller.Files
Imports ElvaRia.Data.Local.Models

Namespace Controller.SubtitleData

    ''' <summary>
    ''' A purely time-based trigger: the base monitor's sync start is requested at most once per
    ''' minute.
    ''' </summary>
    Friend Class CvSubtitleChangeMonitor
        Inherits CvLibraryDatabaseFileChangeMonitor

        ''' <summary>
        ''' Starts at DateTime.MinValue, so the first call always passes the one-minute check.
        ''' </summary>
        Private _lastSyncTime As DateTime

        Public Sub New(parentProvider As IServiceProvider)
            MyBase.New(parentProvider)
        End Sub

        Protected Overrides Function TryToStartSyncSchedule() As Boolean
            Try
                Dim now = DateTime.Now
                ' Example: after a sync at 10:00:00, a call at 10:00:40 returns True without
                ' starting anything. A call at 10:01:00 records the new time, requests the sync
                ' and returns False. The base call's result is ignored.
                If _lastSyncTime.AddMinutes(1) <= now Then
                    _lastSyncTime = now
                    MyBase.TryToStartSyncSchedule()
                    Return False
                Else
                    Return True
                End If
            Catch ex As ThreadAbortException
                Throw ex
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Message:="An error occurred while trying to start subtitle upload process.", [GUID]:="{F9C2D7D1-ADC6-4A94-825F-F3F6869A4C11}")
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Its constructor fills the host's service container, and Run consumes those services on each
    ''' scheduled pass.
    ''' </summary>
    Friend Class CvSubtitleUpdateControllerHost
        Inherits CvProcessControllerHost

        Private ReadOnly _crmId As Integer

        Public Sub New(parentProvider As IServiceProvider)

            MyBase.New(parentProvider)


            ' The home user comes first because the customer id, the calculator and the admin
            ' proxy are all derived from it.
            Dim cvHomeUser = New CvHomeUser()
            services.AddService(GetType(CvHomeUser), cvHomeUser)
            _crmId = GetCrmId(cvHomeUser.UserName)

            Dim cvHomeCalculator = New CvHomeCalculator(cvHomeUser)
            services.AddService(GetType(CvHomeCalculator), cvHomeCalculator)

            Dim cvHomeAdmin As New Components.Net.CvHomeAdmin() With {
                .Proxy = cvHomeUser.Proxy
            }
            services.AddService(GetType(Components.Net.CvHomeAdmin), cvHomeAdmin)

            Dim fileSyncManager As New FileSyncManager(Me)
            services.AddService(GetType(FileSyncManager), fileSyncManager)

            Dim fileSyncController As New FileSyncController(Me)
            services.AddService(GetType(FileSyncController), fileSyncController)

            ' The API client is built from the container after the earlier registrations. The data
            ' store comes from the parent provider's ILiteDbRepositoryFactory with the Home
            ' context.
            Dim homeApiClient As IHomeApiClient = HomeApiClientFactory.CreateServiceClient(services)

            services.AddService(GetType(IHomeApiClient), homeApiClient)
            Dim dataStore As IDataStore = New LiteDbDataStore(parentProvider.GetService(Of ILiteDbRepositoryFactory)(), DataStoreContext.Home)

            services.AddService(GetType(IDataStore), dataStore)

            ' The uploader takes the client and store back out through GetService, so both must be
            ' added before this line; a customer id of 0 is passed in unchanged and only rejected
            ' in Run.
            Dim subtitleUploader As New SubtitleUploader(_crmId, Me.GetService(Of IHomeApiClient)(), Me.GetService(Of IDataStore)())

            services.AddService(GetType(SubtitleUploader), subtitleUploader)

        End Sub


        ''' <summary>
        ''' One pass: check the customer id, read the online-synced videos from the library, ask the
        ''' uploader which have pending subtitles, set the proxy and upload them in sequence.
        ''' </summary>
        Protected Overrides Sub Run()

            Try

                ' ProcedureStarted always fires. The two "nothing to do" returns below end without
                ' ProcedureFinished or ProcedureAborted, and an invalid id raises only
                ' ProcedureAborted.
                OnProcedureStarted(EventArgs.Empty)

                ' GetCrmId returns 0 for any name it cannot use, so this check covers both a
                ' missing and an unparsable user name.
                If _crmId <= 0 Then
                    OnProcedureAborted(New FenviNor.CvEventArgs("Invalid customer id.", Nothing))
                    Return
                End If

                Dim onlineVideosWithSubtitle As List(Of CvVideo) = Nothing
                Using cvLibraryDs = Service.Controller.DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                    cvLibraryDs.LoadAllLibraryVideos(FenviNor.ClkPackage.ObjectType.Video, True)
                    onlineVideosWithSubtitle = cvLibraryDs.GetOnlineSyncedVideos()
                End Using

                If onlineVideosWithSubtitle Is Nothing OrElse onlineVideosWithSubtitle.Count = 0 Then
                    ServiceLog.RecordMessage(Message:="No video contains subtilte.", [GUID]:="{26EBF974-3D66-4E27-8090-384F79BB8255}")
                    Return
                End If

                Dim uploader = Me.GetService(Of SubtitleUploader)()
                Dim pendingVideos = uploader.GetSubtitlePendingVideos(onlineVideosWithSubtitle)

                If pendingVideos Is Nothing OrElse pendingVideos.Count = 0 Then
                    ServiceLog.RecordMessage(Message:="No subtitle needs to be uploaded.", [GUID]:="{BD94076F-BCCD-41E0-97A8-499A276A7533}")
                    Return
                End If

                ServiceLog.RecordMessage(Message:=$"Number of videos have subtitles pending for upload: {pendingVideos.Count}", [GUID]:="{8C5ACBB6-D907-48CD-8C2E-985862B65870}")

                Using netExHdl As New FenviNor.CvNetEx()
                    ' WebRequest.DefaultWebProxy is process-wide, so this proxy also applies to
                    ' every later WebRequest in the service, not only to these uploads.
                    System.Net.WebRequest.DefaultWebProxy = netExHdl.GetCurrentProxy()
                End Using


                ' Uploads run one after another on this thread. An exception from one video ends
                ' the loop and raises ProcedureAborted, and the remaining videos are skipped.
                For Each video In pendingVideos

                    uploader.Upload(video)
                Next

                OnProcedureFinished(EventArgs.Empty)

            Catch ex As ThreadAbortException

                ' Both catch paths wrap the cause in a CvEventArgs, which the aborted handler in
                ' CvSubtitleUpdateHost casts to.
                OnProcedureAborted(New FenviNor.CvEventArgs("Process thread is aborted.", ex))
            Catch ex As Exception
                OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
            End Try

        End Sub

        ''' <summary>
        ''' Takes the first run of digits in the user name as the id: "adm12345" gives 12345 and
        ''' "ab12cd34" gives 12. Nothing or whitespace returns 0 without logging. A name with no
        ''' digits, or a digit run too large for Integer, makes Parse throw; that is logged and also
        ''' gives 0.
        ''' </summary>
        Private Function GetCrmId(admUserName As String) As Integer

            Try

                If String.IsNullOrWhiteSpace(admUserName) Then
                    Return 0
                End If

                Dim numbers = System.Text.RegularExpressions.Regex.Match(admUserName, "\d+").Value
                Return Integer.Parse(numbers)

            Catch ex As Exception

                ServiceLog.RecordMessage(ex, Message:=$"Failed to get Customer Id with ADM account - {admUserName}", [GUID]:="{CAA1A4E8-38B6-4FE1-97D4-61EE9753CCEC}")
            End Try

            Return 0
        End Function

    End Class

    ''' <summary>
    ''' Follows the same pattern as the licensed-record host: StartMonitoring builds the controller,
    ''' a schedule configuration pointing at StartUpdateSubtitle and StopUpdateSubtitle, and the
    ''' invoker host. Dispose releases the configuration, the invoker host and then the controller,
    ''' each in its own Try.
    ''' </summary>
    Friend Class CvSubtitleUpdateHost
        Implements IScheduledTaskHost

        Private disposedValue As Boolean
#Region "Member Declaration"

        Private Const CONTROLLER_ACCESS_TIMEOUT As Integer = 30000
        ''' <summary>
        ''' Shared by StartUpdateSubtitle and StopUpdateSubtitle, so starts and stops go through
        ''' ThreadSafeAccessor on one token.
        ''' </summary>
        Private controllerAccessToken As Integer

        Private hdlSubtitleUpdateInvokerHost As CvSubtitleUpdateInvokerHost
        Private hdlCtrlSubtitleUpdate As CvSubtitleUpdateControllerHost
        Private hdlScheduleConfig As CvScheduleConfigure

#End Region

        Public Sub New()
        End Sub

        Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring

            Try

                hdlCtrlSubtitleUpdate = New CvSubtitleUpdateControllerHost(BasicServiceProvider.Services)
                AddHandler hdlCtrlSubtitleUpdate.ProcedureStarted, AddressOf Me.CvSubtitleUpdateControllerHost_OnProcedureStarted
                AddHandler hdlCtrlSubtitleUpdate.ProcedureAborted, AddressOf Me.CvSubtitleUpdateControllerHost_OnProcedureAborted
                AddHandler hdlCtrlSubtitleUpdate.ProcedureFinished, AddressOf Me.CvSubtitleUpdateControllerHost_OnProcedureFinished

                hdlScheduleConfig = New CvScheduleConfigure With {
                   .StartSyncScheduleDelegate = AddressOf Me.StartUpdateSubtitle,
                   .StopSyncScheduleDelegate = AddressOf Me.StopUpdateSubtitle,
                   .ProcessHost = hdlCtrlSubtitleUpdate}


                hdlSubtitleUpdateInvokerHost = New CvSubtitleUpdateInvokerHost() With {
                    .ScheduleConfig = hdlScheduleConfig,
                    .ProcessHost = hdlCtrlSubtitleUpdate}

                hdlSubtitleUpdateInvokerHost.StartMonitoring()

            Catch ex As ThreadAbortException
                Throw ex
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, [GUID]:="{42B1DA9A-52E4-4B82-8B89-AE2927065B46}")
            End Try

        End Sub

#Region "Implementation of IDisposable"
        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then

                Try

                    If Me.hdlScheduleConfig IsNot Nothing Then Me.hdlScheduleConfig.Dispose()
                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try

                Try

                    If Me.hdlSubtitleUpdateInvokerHost IsNot Nothing Then Me.hdlSubtitleUpdateInvokerHost.Dispose()

                    Me.hdlSubtitleUpdateInvokerHost = Nothing

                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try

                Try

                    If Me.hdlCtrlSubtitleUpdate IsNot Nothing Then Me.hdlCtrlSubtitleUpdate.Dispose()

                    Me.hdlCtrlSubtitleUpdate = Nothing

                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' If the token is not acquired within CONTROLLER_ACCESS_TIMEOUT, the request is dropped.
        ''' Otherwise the controller is started only when not already Running. StartMonitoring must
        ''' have created the controller, since there is no Nothing check here.
        ''' </summary>
        Private Sub StartUpdateSubtitle()

            Dim isControllerAccessTokenAcquired As Boolean = False

            Try

                isControllerAccessTokenAcquired = ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)

                If Not isControllerAccessTokenAcquired Then Exit Sub

                If Not Me.hdlCtrlSubtitleUpdate.Running Then

                    Me.hdlCtrlSubtitleUpdate.Start(Nothing)
                End If

            Catch ex As ThreadAbortException
                Throw ex
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, [GUID]:="{923F4907-ED53-4095-B3BF-E1084235DE6E}")
            Finally

                If isControllerAccessTokenAcquired Then

                    ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Stops only a controller that exists and is Running. The Finally returns the token only
        ''' when this call acquired it.
        ''' </summary>
        Private Sub StopUpdateSubtitle()

            Dim isControllerAccessTokenAcquired As Boolean = False

            Try

                isControllerAccessTokenAcquired = ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)

                If Not isControllerAccessTokenAcquired Then Exit Sub

                If Me.hdlCtrlSubtitleUpdate IsNot Nothing AndAlso Me.hdlCtrlSubtitleUpdate.Running Then

                    Me.hdlCtrlSubtitleUpdate.Stop()
                End If


            Catch ex As ThreadAbortException
                Throw ex
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, [GUID]:="{D298F8C0-71BE-4197-B0AA-15673D70D4E8}")
            Finally

                If isControllerAccessTokenAcquired Then

                    ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
                End If

            End Try

        End Sub

        Private Sub CvSubtitleUpdateControllerHost_OnProcedureStarted(sender As Object, e As EventArgs)
            ServiceLog.RecordMessage([GUID]:="{F17A6D13-A5F2-4002-89FB-FA3A12A4238B}", Message:="Subtitle uploading process has started...")
        End Sub

        Private Sub CvSubtitleUpdateControllerHost_OnProcedureAborted(sender As Object, e As EventArgs)
            ' The cast requires every ProcedureAborted to carry a CvEventArgs, as each raise in
            ' Run does; both the exception and the message are passed on to the log.
            Dim eArgs As FenviNor.CvEventArgs = CType(e, FenviNor.CvEventArgs)
            ServiceLog.RecordMessage(eArgs.Exception, [GUID]:="{D72F90EF-AA6F-4C67-B88A-7E52C6C900E6}", Message:=$"Subtitle uploading process failed. Reason: {eArgs.Message}")
        End Sub

        Private Sub CvSubtitleUpdateControllerHost_OnProcedureFinished(sender As Object, e As EventArgs)
            ServiceLog.RecordMessage([GUID]:="{79B07F80-D0EA-42D3-AD11-C5505DCC4096}", Message:="Subtitle uploading process has finished.")
        End Sub

    End Class

End Namespace
