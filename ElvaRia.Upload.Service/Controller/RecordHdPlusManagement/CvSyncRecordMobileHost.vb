Imports System.Threading
Imports ElvaRia.Upload.Service.Controller.FileAccess
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components

Namespace Controller.RecordHdPlusManagement
''' <summary>
''' Manage the all operations for record publishing
''' </summary>
''' <remarks></remarks>
Friend Class CvSyncRecordMobileHost
    Implements IScheduledTaskHost

#Region "Member Variables"
    'this is used for locking access to controller
    Private Const CONTROLLER_ACCESS_TIMEOUT As Int32 = 30000
    ''' <summary>
    ''' Start and stop both lock on this token, so a scheduled start and stop never touch the
    ''' controller at the same time.
    ''' </summary>
    Private controllerAccessToken As Int32

    ''passing between th main thread and schedule thread
    Private hdlScheduleInvokerHost As CvSyncRecordMobileControllerInvokerHost
    ''variables that can only be accessed by the Schedule Thread
    Private hdlCtrlSyncRecordMobile As CvSyncRecordMobileControllerHost
    Private hdlScheduleConfig As CvScheduleConfigure
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()

    End Sub
#End Region
#Region "IScheduledTaskHost Implementation"
    ''' <summary>
    ''' Begin monitoring for new sync invitation on restart blackboard
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring

        ' The licence check comes first. An unlicensed account returns before any controller or
        ' monitor is created, so Dispose finds all three fields still Nothing.
        Try
            'sync of publish plus videos can only be done on licensed machine and account
            If Not IsLicensedForMobile() Then
                ' An unlicensed account is logged and the method returns without throwing. The
                ' service carries on without this task.
                ServiceLog.RecordMessage(Nothing, "This account is not licensed for ElvaRia Online HD version",
                            "{5AC21110-8B48-488E-A830-9373EE39AB32}")
                'This process can only be done on licensed account and machine
                'currently only Premium subscriber with paid subscription has enabled this feature
                Return
            End If

            ' One controller instance is shared by the schedule config and the invoker host, so
            ' both start and stop the same run.
            hdlCtrlSyncRecordMobile = New CvSyncRecordMobileControllerHost(BasicServiceProvider.Services)
            ' Handlers are attached before monitoring starts, so events from the first scheduled
            ' run reach them.
            AddHandler hdlCtrlSyncRecordMobile.ProcedureStarted, AddressOf CvSyncRecordMobileControllerHost_OnProcedureStarted
            AddHandler hdlCtrlSyncRecordMobile.ProcedureAborted, AddressOf CvSyncRecordMobileControllerHost_OnProcedureAborted
            AddHandler hdlCtrlSyncRecordMobile.ProcedureFinished, AddressOf CvSyncRecordMobileControllerHost_OnProcedureFinished

            ' The schedule reaches the controller only through these delegates, which take the
            ' access token before calling Start or Stop.
            Me.hdlScheduleConfig = New CvScheduleConfigure() With {
                .StartSyncScheduleDelegate = AddressOf StartProcessSyncRecordMobile,
                .StopSyncScheduleDelegate = AddressOf StopProcessSyncRecordMobile,
                .ProcessHost = hdlCtrlSyncRecordMobile
            }

            Me.hdlScheduleInvokerHost = New CvSyncRecordMobileControllerInvokerHost() With {
                .ScheduleConfig = Me.hdlScheduleConfig,
                .ProcessHost = hdlCtrlSyncRecordMobile
            }
            Me.hdlScheduleInvokerHost.StartMonitoring()


        Catch ex As ThreadAbortException
            ' Thread aborts are rethrown. Any other failure is logged and swallowed, so a failed
            ' setup leaves the task idle rather than stopping the service.
            Throw

        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{D8EB8900-B6B9-4AB4-8FA7-E2BFA86FE5C7}")
        End Try
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Each disposal sits in its own Try, so one failing Dispose does not skip the others.
            ' Errors go only to the console.
            Try
                If Not Me.hdlScheduleConfig Is Nothing Then
                    Me.hdlScheduleConfig.Dispose()
                End If
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
            Try
                If Not Me.hdlScheduleInvokerHost Is Nothing Then
                    Me.hdlScheduleInvokerHost.Dispose()
                End If
                Me.hdlScheduleInvokerHost = Nothing
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
            Try
                If Not Me.hdlCtrlSyncRecordMobile Is Nothing Then
                    Me.hdlCtrlSyncRecordMobile.Dispose()
                End If
                Me.hdlCtrlSyncRecordMobile = Nothing
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If
        ' This is set even when disposal threw, so a second call does nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#End Region
#Region "schedule controll"

    ''' <summary>
    ''' Start the sync process of the records if it is not running
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartProcessSyncRecordMobile()

        Dim acquired As Boolean = False
        Try
            ' This waits up to CONTROLLER_ACCESS_TIMEOUT (30000 ms, 30 seconds). On timeout this
            ' scheduled start is dropped without logging and waits for the next trigger.
            acquired = ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
            If Not acquired Then
                Return
                'not proceed because we could not access the controller
            End If
            ''we have an opportunity to generate the report
            If Not Me.hdlCtrlSyncRecordMobile.Running Then
                Me.hdlCtrlSyncRecordMobile.Start(Nothing)
            End If
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{E6E9309C-D460-45F4-ACF5-5E1509C464E2}")
        Finally
            ' The token is returned only when it was acquired, so a timed-out caller never
            ' releases another caller's access.
            If acquired = True Then
                ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
            End If
        End Try
    End Sub
    Private Sub StopProcessSyncRecordMobile()
        'access to the record sync controller is now in a critical region that only
        '     one thread should be able to access at a time.
        Dim acquired As Boolean = False
        Try
            acquired = ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
            If Not acquired Then
                Return
                'not proceed because we could not access the controller
            End If
            ' Stopping when nothing is running does nothing.
            If Not Me.hdlCtrlSyncRecordMobile Is Nothing AndAlso Me.hdlCtrlSyncRecordMobile.Running Then
                Me.hdlCtrlSyncRecordMobile.Stop()
            End If
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{E40C9480-8B31-456A-A8B1-5494A9DB09E0}")
        Finally
            If acquired = True Then
                ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
            End If
        End Try
    End Sub
#End Region
#Region "Properties and controller events"
    Private Function IsLicensedForMobile() As Boolean
        ' Mobile sync is enabled only when the licence product list holds a licence under this key;
        ' validation adds the key with Nothing when the product is not licensed.
        Return ProductLicenceManager.ProductList.ContainsKey("LibraryHd+") AndAlso ProductLicenceManager.ProductList("LibraryHd+") IsNot Nothing
    End Function

    Private Sub CvSyncRecordMobileControllerHost_OnProcedureStarted(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Aborted event of record sync procedure
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CvSyncRecordMobileControllerHost_OnProcedureAborted(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ServiceLog.RecordMessage(Nothing, "Sync records for ElvaRia Online HD version was aborted.", "{0528E87B-A0FB-41E9-90E0-8BABADDA94EB}")
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{8C0B5BDF-5528-4359-8979-815B70340412}")
        Finally
            ' A collection is forced after every aborted run, including when logging the abort
            ' fails.
            GC.Collect()
        End Try
    End Sub

    Private Sub CvSyncRecordMobileControllerHost_OnProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Exit Try goes straight to Finally, so a finished run only forces a collection.
            Exit Try

        Finally
            GC.Collect()
        End Try
    End Sub

#End Region
End Class
End Namespace
