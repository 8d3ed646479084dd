' Owns the library structure update pipeline. StartMonitoring builds the controller host that runs
' the update and wires its started, aborted and finished events to log messages. It also builds a
' schedule configuration whose start and stop delegates point back at this class. The
' configuration and controller are handed to an invoker host, which then starts monitoring. Start
' and stop requests both go through ThreadSafeAccessor with the same token field, and each acts
' only when the controller's Running state calls for it.
#Region "Imports"
Imports System.Threading
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Log
#End Region

Namespace Controller.LibraryStructureUpdate
    Friend Class CvLibraryStructureUpdateHost
        Implements IScheduledTaskHost
        Implements IDisposable


#Region "Private Fields"
        ''' <summary>
        ''' Wait limit of 30,000 passed to ThreadSafeAccessor.AcquireAccess by both the start and
        ''' stop methods.
        ''' </summary>
        Private Const ControllerAccessTimeout As Integer = 30 * 1000

        ''' <summary>
        ''' Token field used by both StartLibraryStructureUpdate and StopLibraryStructureUpdate when
        ''' acquiring and returning access.
        ''' </summary>
        Private _controllerAccessToken As Integer = 0

        Private _hdlScheduleInvokerHost As CvLibraryStructureUpdateInvokerHost
        Private _hdlCtrlStructureUpdate As CvLibraryStructureUpdateControllerHost
        Private _hdlScheduleConfig As CvScheduleConfigure
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Failures while building or starting are logged and swallowed; any fields set before the
        ''' failure stay set, and Dispose still cleans them up through its null checks.
        ''' </summary>
        Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring
            Try
                '
                ' Create CvLibraryStructureUpdateControllerHost object
                '
                Me._hdlCtrlStructureUpdate = New CvLibraryStructureUpdateControllerHost(BasicServiceProvider.Services)

                AddHandler Me._hdlCtrlStructureUpdate.ProcedureStarted, AddressOf CvLibraryStructureUpdateControllerHost_OnProcedureStarted
                AddHandler Me._hdlCtrlStructureUpdate.ProcedureAborted, AddressOf CvLibraryStructureUpdateControllerHost_OnProcedureAborted
                AddHandler Me._hdlCtrlStructureUpdate.ProcedureFinished, AddressOf CvLibraryStructureUpdateControllerHost_OnProcedureFinished


                ' The configuration calls back into this host through the two delegates and also
                ' holds the controller as ProcessHost.
                Me._hdlScheduleConfig = New CvScheduleConfigure With {
                    .StartSyncScheduleDelegate = AddressOf StartLibraryStructureUpdate,
                    .StopSyncScheduleDelegate = AddressOf StopLibraryStructureUpdate,
                    .ProcessHost = Me._hdlCtrlStructureUpdate
                }

                '
                ' Start CvLibraryStructureUpdateInvokerHost
                '
                Me._hdlScheduleInvokerHost = New CvLibraryStructureUpdateInvokerHost With {
                    .ScheduleConfig = Me._hdlScheduleConfig,
                    .ProcessHost = Me._hdlCtrlStructureUpdate
                }
                ' The invoker is started last, after the configuration and controller it was given
                ' already exist.
                Me._hdlScheduleInvokerHost.StartMonitoring()

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{7760C108-9AD1-4FBB-B57B-B1B7FBEFDB67}")
            End Try
        End Sub

        ''' <summary>
        ''' Each object is disposed in its own Try, so an exception from one is written to the
        ''' console and the rest are still disposed. The disposing flag is not consulted, and
        ''' disposedValue makes repeat calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                Try
                    If Me._hdlScheduleConfig IsNot Nothing Then
                        Me._hdlScheduleConfig.Dispose()
                    End If
                Catch ex As Exception
                    Console.WriteLine(ex.ToString())
                End Try

                Try
                    If Me._hdlScheduleInvokerHost IsNot Nothing Then
                        Me._hdlScheduleInvokerHost.Dispose()
                    End If

                    Me._hdlScheduleInvokerHost = Nothing
                Catch ex As Exception
                    Console.WriteLine(ex.ToString())
                End Try

                Try
                    If Me._hdlCtrlStructureUpdate IsNot Nothing Then
                        Me._hdlCtrlStructureUpdate.Dispose()
                    End If

                    Me._hdlCtrlStructureUpdate = Nothing
                Catch ex As Exception
                    Console.WriteLine(ex.ToString())
                End Try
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
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Returns quietly if access is not acquired within the timeout. Start is skipped when the
        ''' controller is already running or was cleared by Dispose. Access is returned in Finally
        ''' only if it was acquired.
        ''' </summary>
        Private Sub StartLibraryStructureUpdate()
            Dim retVal As Boolean = False

            Try
                retVal = ThreadSafeAccessor.AcquireAccess(Me._controllerAccessToken, ControllerAccessTimeout)

                If retVal = False Then
                    Exit Sub
                End If

                If Me._hdlCtrlStructureUpdate IsNot Nothing AndAlso Not Me._hdlCtrlStructureUpdate.Running Then
                    Me._hdlCtrlStructureUpdate.Start(Nothing)
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{02037196-55F9-41EE-A991-A21552DE6EF1}")
            Finally
                If retVal Then
                    ThreadSafeAccessor.ReturnAccess(Me._controllerAccessToken)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of StartLibraryStructureUpdate: under the same token and timeout, it stops the
        ''' controller only if it is running.
        ''' </summary>
        Private Sub StopLibraryStructureUpdate()
            Dim retVal As Boolean = False

            Try
                retVal = ThreadSafeAccessor.AcquireAccess(Me._controllerAccessToken, ControllerAccessTimeout)

                If retVal = False Then
                    Exit Sub
                End If

                If Me._hdlCtrlStructureUpdate IsNot Nothing AndAlso Me._hdlCtrlStructureUpdate.Running Then
                    Me._hdlCtrlStructureUpdate.Stop()
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{4EAE83F3-565E-400C-A876-2890834F9363}")
            Finally
                If retVal Then
                    ThreadSafeAccessor.ReturnAccess(Me._controllerAccessToken)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' These three handlers only log the controller's progress.
        ''' </summary>
        Private Sub CvLibraryStructureUpdateControllerHost_OnProcedureStarted(ByVal sender As Object, ByVal e As EventArgs)
            ServiceLog.RecordMessage(Nothing, "Sending categories to remote server...", "{FF7FBD20-39B6-4EFE-B37B-A30525348845}")
        End Sub

        Private Sub CvLibraryStructureUpdateControllerHost_OnProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
            ServiceLog.RecordMessage(Nothing, "Category update process was aborted.", "{05B45CDC-D170-4C41-ADEE-6831ED6BD4B2}")
        End Sub

        Private Sub CvLibraryStructureUpdateControllerHost_OnProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
            ServiceLog.RecordMessage(Nothing, "Category update process completed.", "{50A57AD5-D976-49EF-A4FC-D18AC0424255}")
        End Sub
#End Region

    End Class
End Namespace
