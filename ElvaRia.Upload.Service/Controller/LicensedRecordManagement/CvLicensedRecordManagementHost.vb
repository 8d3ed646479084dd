' Schedules the licensed-record retrieval job and decides when it should run.
' CvLicensedRecordManagementHost creates a controller host and a CvScheduleConfigure whose start
' and stop delegates point at its own token-guarded methods. It then hands both to a
' CvLicensedRecordMgrInvokerHost, which starts a schedule-configuration monitor and a
' CvLicensedRecordChangeMonitor and keeps them in one list so they can be disposed together. The
' change monitor reads the licensed unsynced video ids from the library database. It asks its base
' monitor to start a sync only when that id set differs from the stored one, or when the stored
' set has passed its 24-hour validity.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Service.Log
Imports Microsoft.VisualBasic.FileIO
Imports System.Threading
Imports System.Data.SqlClient

Namespace Controller.LicensedRecordManagement

    ''' <summary>
    ''' Every invoker it creates receives the same ScheduleConfig and ProcessHost, so both
    ''' properties must be set before StartMonitoring is called.
    ''' </summary>
    Friend Class CvLicensedRecordMgrInvokerHost
        Implements IScheduleInvoker

        Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost
            Get
                Return _ProcessHost
            End Get
            Set(value As CvProcessControllerHost)
                Me._ProcessHost = value
            End Set
        End Property
        Dim _ProcessHost As CvProcessControllerHost

        Public Property ScheduleConfig As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig
            Get
                Return _ScheduleConfig
            End Get
            Set(value As CvScheduleConfigure)
                Me._ScheduleConfig = value
            End Set
        End Property
        Dim _ScheduleConfig As CvScheduleConfigure

        ''' <summary>
        ''' Holds every invoker that StartMonitoring started; StopMonitoring disposes them in the
        ''' order they were added.
        ''' </summary>
        Private controllerList As List(Of IScheduleInvoker)

        Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring

            Try

                ' StopMonitoring disposes the invokers recorded in controllerList. The change
                ' monitor below is created directly and recorded there as well.
                Dim scheduleConfigMonitor = Me.CreateScheduleInvoker(Of CvScheduleConfigMonitor)()
                scheduleConfigMonitor.StartMonitoring()

                ' This monitor is built with New rather than CreateScheduleInvoker because its
                ' only constructor needs the service provider, which the New() constraint cannot
                ' supply; the two properties are therefore copied by hand.
                Dim logChangeMonitor As New CvLicensedRecordChangeMonitor(BasicServiceProvider.Services) With {
                    .ProcessHost = Me.ProcessHost, .ScheduleConfig = Me.ScheduleConfig}
                Me.controllerList.Add(logChangeMonitor)
                logChangeMonitor.StartMonitoring()


            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, [GUID]:="{A5E3FEB6-41F1-49DF-8260-49E4A4C98637}")
            End Try

        End Sub


#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The disposedValue guard makes a second Dispose a no-op; the disposing flag itself is
            ' not consulted.
            If Not Me.disposedValue Then


                Me.StopMonitoring()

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

        Sub New()

            controllerList = New List(Of IScheduleInvoker)

        End Sub

        Private Sub StopMonitoring()

            Try

                For Each controller As IScheduleInvoker In Me.controllerList

                    ' Each Dispose has its own Try, so one failing invoker does not keep the
                    ' remaining ones from being disposed.
                    Try

                        controller.Dispose()
                    Catch ex As ThreadAbortException
                        Throw
                    Catch ex As Exception

                        ServiceLog.RecordMessage(ex, [GUID]:="{F7A0D022-C8D0-489B-98C8-3B41B1947935}")
                    End Try
                Next

                ' After Clear, a later call finds nothing left to dispose.
                Me.controllerList.Clear()

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Configures a new T with this host's ScheduleConfig and ProcessHost and records it in
        ''' controllerList. The function-name variable holds the result, so the object added to the
        ''' list and the object returned are the same, and the caller only has to start it.
        ''' </summary>
        Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T

            Dim newConfigure As New T
            newConfigure.ScheduleConfig = Me.ScheduleConfig
            newConfigure.ProcessHost = Me.ProcessHost

            CreateScheduleInvoker = newConfigure
            controllerList.Add(CreateScheduleInvoker)

        End Function

    End Class

    ''' <summary>
    ''' Creates the controller, schedule configuration and invoker host in StartMonitoring; Dispose
    ''' releases them in a different order: configuration, then invoker host, then controller.
    ''' </summary>
    Friend Class CvLicensedRecordManagementHost
        Implements IScheduledTaskHost

        Private disposedValue As Boolean
#Region "Member Declaration"

        Private Const CONTROLLER_ACCESS_TIMEOUT As Integer = 30000
        ''' <summary>
        ''' Shared by StartProcessLicensedRecords and StopProcessLicensedRecords, so starts and
        ''' stops go through ThreadSafeAccessor on one token, each waiting up to
        ''' CONTROLLER_ACCESS_TIMEOUT.
        ''' </summary>
        Private controllerAccessToken As Integer

        Private hdlScheduleInvokerHost As CvLicensedRecordMgrInvokerHost
        Private hdlCtrlLicensedRecord As CvLicensedRecordControllerHost
        Private hdlScheduleConfig As CvScheduleConfigure

#End Region

        Public Sub New()
        End Sub

        Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring

            Try

                ' The three controller events only feed the log handlers at the end of this class;
                ' this same controller instance becomes the ProcessHost of both the schedule
                ' configuration and the invoker host.
                hdlCtrlLicensedRecord = New CvLicensedRecordControllerHost(BasicServiceProvider.Services)
                AddHandler hdlCtrlLicensedRecord.ProcedureStarted, AddressOf Me.CvLicensedRecordControllerHost_OnProcedureStarted
                AddHandler hdlCtrlLicensedRecord.ProcedureAborted, AddressOf Me.CvLicensedRecordControllerHost_OnProcedureAborted
                AddHandler hdlCtrlLicensedRecord.ProcedureFinished, AddressOf Me.CvLicensedRecordControllerHost_OnProcedureFinished

                ' Start and stop requests from the schedule arrive through these delegates, which
                ' add the access-token guard and the Running check around the controller.
                hdlScheduleConfig = New CvScheduleConfigure With {
                   .StartSyncScheduleDelegate = AddressOf Me.StartProcessLicensedRecords,
                   .StopSyncScheduleDelegate = AddressOf Me.StopProcessLicensedRecords,
                   .ProcessHost = hdlCtrlLicensedRecord}

                hdlScheduleInvokerHost = New CvLicensedRecordMgrInvokerHost() With {
                    .ScheduleConfig = hdlScheduleConfig,
                    .ProcessHost = hdlCtrlLicensedRecord
                }

                hdlScheduleInvokerHost.StartMonitoring()

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, [GUID]:="{4DCFCF82-5683-460F-8C64-35696E0E9CDB}")
            End Try

        End Sub

#Region "Implementation of IDisposable"
        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then

                ' Each resource is released in its own Try so one failure does not leave the
                ' others undisposed; these errors go to the console, not to ServiceLog.
                Try

                    If Me.hdlScheduleConfig IsNot Nothing Then Me.hdlScheduleConfig.Dispose()
                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try

                Try

                    If Me.hdlScheduleInvokerHost IsNot Nothing Then

                        Me.hdlScheduleInvokerHost.Dispose()
                    End If

                    Me.hdlScheduleInvokerHost = Nothing

                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try

                Try

                    If Me.hdlCtrlLicensedRecord IsNot Nothing Then

                        Me.hdlCtrlLicensedRecord.Dispose()
                    End If

                    Me.hdlCtrlLicensedRecord = Nothing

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
        ''' If the token is not acquired in time, the request is dropped without logging. Otherwise
        ''' Start runs only when the controller is not already Running, so overlapping requests do
        ''' not start it twice. There is no Nothing check here, so StartMonitoring must have created
        ''' the controller first.
        ''' </summary>
        Private Sub StartProcessLicensedRecords()

            Dim isControllerAccessTokenAcquired As Boolean = False

            Try

                isControllerAccessTokenAcquired = ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)

                If Not isControllerAccessTokenAcquired Then Exit Sub

                If Not Me.hdlCtrlLicensedRecord.Running Then

                    Me.hdlCtrlLicensedRecord.Start(Nothing)
                End If

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, [GUID]:="{8D69EAB7-2DFE-47D4-BDAD-C50782079DC8}")
            Finally

                ' Only a token this call actually acquired is returned, so an early exit after a
                ' failed acquire releases nothing.
                If isControllerAccessTokenAcquired Then

                    ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Drops the request when the token times out. Stop is called only on a controller that
        ''' exists and reports Running.
        ''' </summary>
        Private Sub StopProcessLicensedRecords()

            Dim isControllerAccessTokenAcquired As Boolean = False

            Try

                isControllerAccessTokenAcquired = ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)

                If Not isControllerAccessTokenAcquired Then Exit Sub

                If Me.hdlCtrlLicensedRecord IsNot Nothing AndAlso Me.hdlCtrlLicensedRecord.Running Then

                    Me.hdlCtrlLicensedRecord.Stop()
                End If


            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, [GUID]:="{AC6A763E-1BF4-4D3A-9FD2-454EDA3A6413}")
            Finally

                If isControllerAccessTokenAcquired Then

                    ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
                End If

            End Try

        End Sub

        Private Sub CvLicensedRecordControllerHost_OnProcedureStarted(sender As Object, e As EventArgs)
            ServiceLog.RecordMessage([GUID]:="{689FB23B-C8B1-45CE-896D-7EA39B7A2672}", Message:="Retrieving links for ElvaRia videos just started...")
        End Sub

        Private Sub CvLicensedRecordControllerHost_OnProcedureAborted(sender As Object, e As EventArgs)
            ServiceLog.RecordMessage([GUID]:="{977CF009-0AFA-43A7-BB24-19742FE98138}", Message:="Retrieving links for ElvaRia videos was aborted.")
        End Sub

        Private Sub CvLicensedRecordControllerHost_OnProcedureFinished(sender As Object, e As EventArgs)
            ServiceLog.RecordMessage([GUID]:="{27D7E624-1C8B-427A-8915-7989C15BDCA5}", Message:="Retrieving ElvaRia video links has finished.")
        End Sub

    End Class

    ''' <summary>
    ''' Remembers the licensed unsynced ids it last acted on and requests a sync from the base
    ''' monitor only when they change or the stored list expires.
    ''' </summary>
    Friend Class CvLicensedRecordChangeMonitor
        Inherits CvLibraryDatabaseFileChangeMonitor

        Private Const RECORD_LIST_ID As String = "{34FB4A58-A0DD-40EA-88F5-DEF7DDCF8E83}"
        ''' <summary>
        ''' Ids recorded at the last trigger, held in a NumberList identified by RECORD_LIST_ID with
        ''' a 24-hour ValidPeriod.
        ''' </summary>
        Private lastLicensedUnSyncVideoIdList As NumberList

        ''' <summary>
        ''' Returns False when a sync start was requested or an error occurred, and True when there
        ''' was nothing new; the base call's own result is ignored. Example: with stored ids {4, 9},
        ''' reading {4, 9} before expiry returns True. Reading {4, 9, 12} stores the new list, calls
        ''' the base method and returns False. Reading no ids stores the empty list and returns
        ''' True.
        ''' </summary>
        Protected Overrides Function TryToStartSyncSchedule() As Boolean

            Try

                Dim unSyncVideoDic As Dictionary(Of Integer, FenviNor.CvdbRecord) = Nothing

                ' Only the dictionary outlives this data source. If it is Nothing, the Keys access
                ' below throws, which is logged and returns False.
                Using cvLibraryDs = Service.Controller.DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)

                    cvLibraryDs.LoadRecordBriefContent()
                    unSyncVideoDic = cvLibraryDs.GetLicensedUnsyncVideoList()

                End Using

                ' Keys are widened to Long so the same list can be compared with the stored values
                ' and passed to Initialize.
                Dim unSyncVideoIdList = unSyncVideoDic.Keys.Select(Function(i) CType(i, Long)).ToList

                If unSyncVideoDic.Count > 0 Then

                    Dim isListChanged As Boolean = False
                    Dim lastList = Me.lastLicensedUnSyncVideoIdList.GetValues()

                    If CvLibraryDatabaseFileChangeMonitor.IsListChanged(unSyncVideoIdList, lastList) Then

                        isListChanged = True

                    ElseIf Me.lastLicensedUnSyncVideoIdList.IsExpired() Then

                        isListChanged = True

                    End If

                    If isListChanged Then

                        ' The list is stored before the base call, so if that call throws, the
                        ' same ids do not count as changed on the next check.
                        Me.lastLicensedUnSyncVideoIdList.Initialize(unSyncVideoIdList)
                        MyBase.TryToStartSyncSchedule()

                    Else

                        Return True

                    End If

                    Return False

                Else

                    ' An empty result still replaces the stored list, so the next non-empty read
                    ' is compared against an empty list.
                    Me.lastLicensedUnSyncVideoIdList.Initialize(unSyncVideoIdList)
                    Return True

                End If

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Message:="Unable to start licensed record sync process.", [GUID]:="{55B59936-733C-4431-AB07-38B1D4F65953}")
                Return False
            End Try

        End Function

        Sub New(parentProvider As IServiceProvider)

            MyBase.New(parentProvider)
            Me.lastLicensedUnSyncVideoIdList = Me.CreateNewRecordIdList()

        End Sub

        ''' <summary>
        ''' Identifies the list by a fixed Guid and by this type's full name, and sets the 24-hour
        ''' ValidPeriod.
        ''' </summary>
        Private Function CreateNewRecordIdList() As NumberList

            Dim list = New NumberList(New Guid(RECORD_LIST_ID)) With {
                .Name = Me.GetType.FullName,
                .ValidPeriod = New TimeSpan(24, 0, 0)}

            Return list

        End Function

    End Class

End Namespace
