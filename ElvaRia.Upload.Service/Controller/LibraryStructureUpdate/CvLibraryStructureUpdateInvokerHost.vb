' Starts and owns the monitors that decide when the library structure update runs. StartMonitoring
' creates a schedule configuration monitor and a library structure change monitor, gives each the
' ScheduleConfig and ProcessHost set on this object, keeps both in a list and starts them. Both
' properties must be assigned before StartMonitoring, because they are copied at creation. Dispose
' disposes each monitor in the list once and then empties it.
#Region "Imports"
Imports System.Threading
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Log
Imports FenviNor
#End Region

Namespace Controller.LibraryStructureUpdate
    Friend Class CvLibraryStructureUpdateInvokerHost
        Implements IScheduleInvoker
        Implements IDisposable


        ''' <summary>
        ''' Each monitor created here is added to this list before it starts, so StopMonitoring
        ''' disposes it even if its own start throws.
        ''' </summary>
        Dim _controllerList As New List(Of IScheduleInvoker)
        Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost
        Public Property ScheduleConfig As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig


        Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
            Try
                CreateScheduleInvoker(Of CvScheduleConfigMonitor)().StartMonitoring()

                Dim hdlDbChangeMonitor As New CvLibraryStructureChangeMonitor(BasicServiceProvider.Services)
                hdlDbChangeMonitor.ScheduleConfig = Me.ScheduleConfig
                hdlDbChangeMonitor.ProcessHost = Me.ProcessHost
                Me._controllerList.Add(hdlDbChangeMonitor)
                hdlDbChangeMonitor.StartMonitoring()

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{5F0D85FA-68F0-4634-9ADC-BDE2BC8E69A2}")
            End Try
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                Me.StopMonitoring()
            End If

            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        Private disposedValue As Boolean ' To detect redundant calls

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' A failure disposing one monitor is logged and the loop moves on to the next; the outer
        ''' Catch discards anything else.
        ''' </summary>
        Private Sub StopMonitoring()
            Try
                For Each controller As IScheduleInvoker In Me._controllerList
                    Try
                        controller.Dispose()
                    Catch ex As ThreadAbortException
                        Throw
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, Nothing, "{69F31334-BD97-4C43-8745-C0D1848216DE}")
                    End Try
                Next

                Me._controllerList.Clear()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Creates a monitor through its parameterless constructor, copies this host's
        ''' ScheduleConfig and ProcessHost into it, and registers it in the list before returning
        ''' it.
        ''' </summary>
        Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T
            Dim invoker = New T With {
                .ScheduleConfig = Me.ScheduleConfig,
                .ProcessHost = Me.ProcessHost
            }
            Me._controllerList.Add(invoker)
            Return invoker
        End Function
    End Class
End Namespace
