Imports System.Threading
Imports ElvaRia.Upload.Service.Log

Namespace Controller.SubtitleData
    ''' <summary>
    ''' Watches the schedule file and the library database for the subtitle update host.
    ''' </summary>
    Friend Class CvSubtitleUpdateInvokerHost
        Implements IScheduleInvoker
        Implements IDisposable

        Private ReadOnly _controllerList As New List(Of IScheduleInvoker)
        Private disposedValue As Boolean

        Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost
        Public Property ScheduleConfig As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig

        Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
            Try
                CreateScheduleInvoker(Of CvScheduleConfigMonitor)().StartMonitoring()

                Dim hdlChangeMonitor As New CvSubtitleChangeMonitor(BasicServiceProvider.Services) With {
                    .ScheduleConfig = Me.ScheduleConfig,
                    .ProcessHost = Me.ProcessHost}
                _controllerList.Add(hdlChangeMonitor)
                hdlChangeMonitor.StartMonitoring()
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{2E7B5C1A-4D0F-4B8E-A3C6-9F1D7E2B5A40}")
            End Try
        End Sub

        Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T
            Dim invoker = New T With {
                .ScheduleConfig = Me.ScheduleConfig,
                .ProcessHost = Me.ProcessHost
            }
            _controllerList.Add(invoker)
            Return invoker
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If disposedValue Then Return
            For Each invoker As IScheduleInvoker In _controllerList
                Try
                    invoker.Dispose()
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, Nothing, "{8C4A1F6E-2B7D-4E93-B0A5-6D3E9F1C7B28}")
                End Try
            Next
            _controllerList.Clear()
            disposedValue = True
        End Sub
    End Class
End Namespace
