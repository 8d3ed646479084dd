' Starts and owns the monitors that drive schedule-based cache runs. StartMonitoring creates a
' configuration monitor and a cache record change monitor. Each one receives this host's
' ScheduleConfig and ProcessHost and is then started. Both properties must be set before
' StartMonitoring, because they are copied only when each monitor is created. Disposing the host
' disposes every monitor it holds.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Log


Namespace Controller.CacheProcess

    ''' <summary>
    ''' Invokers made through CreateScheduleInvoker, and the record change monitor, are kept in
    ''' controllerList, so those are disposed when this host is disposed.
    ''' </summary>
    Friend Class CvCacheProcessInvokerHost
        Implements IDisposable
        Implements IScheduleInvoker

        ''' <summary>
        ''' Holds every invoker this host owns, and is emptied after they are disposed.
        ''' </summary>
        Private controllerList As New List(Of IScheduleInvoker)

        Public Property ScheduleConfig() As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig
        Public Property ProcessHost() As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost

        ''' <summary>
        ''' Each invoker is disposed in its own Try, so one failure does not stop the rest. Clearing
        ''' the list makes a second call do nothing.
        ''' </summary>
        Private Sub StopMonitoring()
            Try
                For Each c As IScheduleInvoker In controllerList
                    Try
                        c.Dispose()
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                Next
                controllerList.Clear()
            Catch ex1 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Copies the property values at creation time, so reassigning ScheduleConfig or
        ''' ProcessHost on this host later does not reach invokers already created.
        ''' </summary>
        Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T
            Dim invoker As T

            invoker = New T
            invoker.ScheduleConfig = Me.ScheduleConfig
            invoker.ProcessHost = Me.ProcessHost

            Me.controllerList.Add(invoker)

            Return invoker
        End Function


        Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
            Try
                '3. Start Config Update Event Monitor.
                Dim configMonitor As CvScheduleConfigMonitor = CreateScheduleInvoker(Of CvScheduleConfigMonitor)()
                configMonitor.StartMonitoring()

                '4. Start schedule monitor with Cache Record Change Model.
                Dim recordMonitor As New CvCacheRecordChangeMonitor(BasicServiceProvider.Services) With {
                        .ScheduleConfig = Me.ScheduleConfig,
                        .ProcessHost = Me.ProcessHost
                    }
                ' Added to the list before it starts, so it is still disposed if StartMonitoring
                ' throws.
                Me.controllerList.Add(recordMonitor)
                recordMonitor.StartMonitoring()

            Catch ex1 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{B44825F0-ED11-492A-92AC-723243E6794D}")
            End Try
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean

        ''' <summary>
        ''' disposedValue stops the monitors from being shut down twice. The disposing flag is not
        ''' consulted, so both paths stop the monitors.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                StopMonitoring()
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
