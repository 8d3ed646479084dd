Imports System.Threading
Imports ElvaRia.Upload.Service.Log

Namespace Controller.RecordHdPlusManagement
Friend Class CvSyncRecordMobileControllerInvokerHost
    Implements IScheduleInvoker
    ''' <summary>
    ''' This holds every invoker made by CreateScheduleInvoker. StopMonitoring disposes them and
    ''' then empties the list.
    ''' </summary>
    Private controllerList As New List(Of IScheduleInvoker)

    Private _ProcessHost As CvProcessControllerHost
    Private _ScheduleConfig As CvScheduleConfigure
    Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost
        Get
            Return _ProcessHost
        End Get
        Set(value As CvProcessControllerHost)
            _ProcessHost = value
        End Set
    End Property

    Public Property ScheduleConfig As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig
        Get
            Return _ScheduleConfig
        End Get
        Set(value As CvScheduleConfigure)
            _ScheduleConfig = value
        End Set
    End Property


    Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
        Try
            Me.CreateScheduleInvoker(Of CvScheduleConfigMonitor).StartMonitoring()
            ' This monitor is added to controllerList, so StopMonitoring disposes it.
            Dim changeMonitor = New CvSyncRecordMobileChangeMonitor(BasicServiceProvider.Services) With {
                .ProcessHost = Me.ProcessHost,
                .ScheduleConfig = Me.ScheduleConfig
            }
            controllerList.Add(changeMonitor)
            changeMonitor.StartMonitoring()

        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{DE320FEB-C43E-4F9F-94CC-642FD087A196}")
        End Try

    End Sub

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Monitors are stopped only on the first Dispose call.
            StopMonitoring()

        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#Region "Monitoring"
    Public Sub New()
    End Sub

    Private Sub StopMonitoring()
        Try
            ' Each monitor is disposed in its own Try, so one failure does not leave the rest
            ' running.
            For Each monitor In controllerList
                Try
                    monitor.Dispose()
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception

                    ServiceLog.RecordMessage(ex, Nothing, "{08BF53D9-734F-4220-B592-41CFF902E761}")
                End Try
            Next
            ' The list is cleared, so a repeated stop has nothing left to dispose.
            controllerList.Clear()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Helper function used to create each monitor
    ''' </summary>
    ''' <typeparam name="T">Generic type constrained to IScheduleInvoker</typeparam>
    ''' <returns>The IScheduleInvoker that was created and added to the list of IScheduleInvokers to monitore</returns>
    ''' <remarks>Helper function that adds the monitor created to the list of monitors and also points the monitor to the config</remarks>
    Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T
        ' The invoker gets config and host before it is listed, so every stored invoker points at
        ' this schedule and controller.
        Dim invoker As T = Activator.CreateInstance(Of T)
        invoker.ScheduleConfig = ScheduleConfig
        invoker.ProcessHost = ProcessHost
        controllerList.Add(invoker)
        Return invoker
    End Function
#End Region


End Class
End Namespace
