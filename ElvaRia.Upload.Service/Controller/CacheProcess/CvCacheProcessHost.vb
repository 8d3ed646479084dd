' Builds and tears down the cache-generation pipeline. StartMonitoring creates a controller host
' and subscribes to its abort and finish events. It then wraps the host in a schedule
' configuration whose start and stop delegates call back into this class, and hands both to an
' invoker host that begins monitoring. StartCacheProcess and StopCacheProcess both hold the same
' access token while they touch the controller host. After every run, aborted or finished, global
' temp and log files are cleaned, the next schedule time is shown where settings exist, and a
' garbage collection is forced.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Controller
Imports ElvaRia.Upload.Service.Controller.SyncProcess
Imports ElvaRia.Upload.Service.Log
Imports FenviNor

Namespace Controller.CacheProcess
	Friend Class CvCacheProcessHost
		Implements IScheduledTaskHost
		Private disposedValue As Boolean ' To detect redundant calls

		''' <summary>
		''' Wait limit passed to ThreadSafeAccessor.AcquireAccess whenever a start or stop request
		''' asks for controllerAccessToken.
		''' </summary>
		Private Const CONTROLLER_ACCESS_TIMEOUT As Integer = 30000
		''' <summary>
		''' Token that StartCacheProcess and StopCacheProcess both acquire before touching
		''' hdlCacheProcessHost, and return in their Finally blocks.
		''' </summary>
		Private controllerAccessToken As Integer
		Private hdlScheduleInvokerHost As CvCacheProcessInvokerHost
		Private hdlCacheProcessHost As CvCacheProcessControllerHost
		Private hdlScheduleConfig As CvScheduleConfigure

#Region " Public Methods "

		Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring
			Try
				' The controller host is created first because the schedule configuration and the
				' invoker host both reference it.
				hdlCacheProcessHost = New CvCacheProcessControllerHost(BasicServiceProvider.Services)
				AddHandler hdlCacheProcessHost.ProcedureAborted, AddressOf Me.CacheProcessHost_OnProcedureAborted
				AddHandler hdlCacheProcessHost.ProcedureFinished, AddressOf Me.CacheProcessHost_OnProcedureFinished
				' The schedule side starts and stops caching only through these delegates, so
				' every request goes through the token-guarded methods below.
				hdlScheduleConfig = New CvScheduleConfigure() With {
					.StartSyncScheduleDelegate = New Action(AddressOf StartCacheProcess),
					.StopSyncScheduleDelegate = New Action(AddressOf StopCacheProcess),
					.ProcessHost = hdlCacheProcessHost
				}

				hdlScheduleInvokerHost = New CvCacheProcessInvokerHost() With {
					.ScheduleConfig = hdlScheduleConfig,
					.ProcessHost = hdlCacheProcessHost
				}

				' Monitoring begins only after all three objects are wired. If an earlier step
				' throws, the error is logged and the fields stay partly set, which Dispose
				' tolerates through its null checks.
				hdlScheduleInvokerHost.StartMonitoring()
			Catch ex As Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{EEB28EFF-3F02-4754-BF6C-0E3E1CFA5BE3}")
			End Try
		End Sub

#End Region

		' IDisposable
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' Each object is released in its own Try, so a failure disposing one still lets the
			' others be disposed. A second call does nothing because disposedValue is already
			' True.
			If Not Me.disposedValue Then
				Try
					If hdlScheduleConfig IsNot Nothing Then
						hdlScheduleConfig.Dispose()
					End If
				Catch ex As Exception
					Console.WriteLine(ex.ToString())
				End Try
				Try
					If hdlScheduleInvokerHost IsNot Nothing Then
						hdlScheduleInvokerHost.Dispose()
					End If
					hdlScheduleInvokerHost = Nothing
				Catch ex As Exception
					Console.WriteLine(ex.ToString())
				End Try
				Try
					If hdlCacheProcessHost IsNot Nothing Then
						hdlCacheProcessHost.Dispose()
					End If
					hdlCacheProcessHost = Nothing
				Catch ex As Exception
					Console.WriteLine(ex.ToString())
				End Try
			End If
			Me.disposedValue = True
		End Sub

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

#Region " Private Methods "

		Private Sub StartCacheProcess()
			Dim loopLock As Boolean = False

			Try
				' If the token cannot be acquired within the timeout, the start request is dropped
				' without any log entry.
				loopLock = Components.ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
				If Not loopLock Then
					Return
				End If

				' The Running check makes repeated start requests harmless while a run is in
				' progress.
				If Not Me.hdlCacheProcessHost.Running Then
					Me.hdlCacheProcessHost.Start(Nothing)
				End If
			Finally
				' Access is returned only when it was actually acquired, including when the host
				' throws.
				If loopLock Then
					ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
				End If
			End Try
		End Sub

		Private Sub StopCacheProcess()
			Dim loopLock As Boolean = False

			Try
				loopLock = Components.ThreadSafeAccessor.AcquireAccess(Me.controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
				If Not loopLock Then
					Return
				End If

				' Stopping is skipped when the host was never created or is not running.
				If Me.hdlCacheProcessHost IsNot Nothing AndAlso Me.hdlCacheProcessHost.Running Then
					Me.hdlCacheProcessHost.Stop()
				End If

			Catch ex As Threading.ThreadAbortException
				' Don't do anything
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, "Error occurred while stopping ElvaRia Online cache generation process.", "{DE728236-8ED0-4BC6-B876-673E9F2AAC87}")
			Finally
				If loopLock Then
					ThreadSafeAccessor.ReturnAccess(Me.controllerAccessToken)
				End If
			End Try
		End Sub

		''' <summary>
		''' Cleans files first. If the event carries a real error (not a thread abort or
		''' cancellation), the error is logged and the handler returns without showing the next
		''' schedule time. Cancellations and aborts without an error show it.
		''' </summary>
		Private Sub CacheProcessHost_OnProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
			Try
				CvCleaner.CleanGlobalFilesInCaching()

				If e IsNot Nothing AndAlso TypeOf (e) Is CvEventArgs Then
					Dim cvE As CvEventArgs = DirectCast(e, CvEventArgs)
					If cvE.Exception IsNot Nothing AndAlso Not TypeOf (cvE.Exception) Is Threading.ThreadAbortException AndAlso Not TypeOf (cvE.Exception) Is OperationCanceledException Then
						ServiceLog.RecordMessage(cvE.Exception, String.Format("The caching process was aborted, reason: {0}.", cvE.Exception.Message), "{5F49FA01-59F9-4EFD-AD3B-A9E436DE5271}")
						Return
					End If
				End If

				Dim schCfg As Components.Data.Schedule.ScheduleSettings = Me.hdlScheduleConfig.ScheduleSettings
				' TypeOf is False for Nothing, so this also skips the call when no settings are
				' loaded.
				If TypeOf (schCfg) Is Components.Data.Schedule.ScheduleSettings Then

					Me.hdlScheduleConfig.DisplayNextScheduleTime(schCfg)
				End If

			Catch ex As Threading.ThreadAbortException
				' Don't do anything
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{9E40861A-1EB3-4A38-A332-8C67D63327E5}")
			Finally
				GC.Collect()
			End Try
		End Sub

		''' <summary>
		''' Unlike the abort handler, this one catches thread aborts too and only logs them.
		''' </summary>
		Private Sub CacheProcessHost_OnProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
			Try
				CvCleaner.CleanGlobalFilesInCaching()

				ServiceLog.RecordMessage(, "Caching process completed.", "{A643B9A6-47DA-4712-B137-F693AB521298}")

				Dim schCfg As Components.Data.Schedule.ScheduleSettings = Me.hdlScheduleConfig.ScheduleSettings
				If TypeOf (schCfg) Is Components.Data.Schedule.ScheduleSettings Then
					Me.hdlScheduleConfig.DisplayNextScheduleTime(schCfg)
				End If

			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{8A1E1CA4-81E0-404A-B24C-2BE53F634C4B}")
			Finally
				GC.Collect()
			End Try
		End Sub

#End Region

	End Class
End Namespace
