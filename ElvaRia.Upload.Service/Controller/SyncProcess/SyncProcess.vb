' Schedules two background jobs, a record-file upload and a video sync, and decides when a
' licensed-record sync should be triggered. Each host class builds its controller host on
' BasicServiceProvider.Services and subscribes to its Started, Aborted and Finished events. It
' then hands a CvScheduleConfigure, holding that host's own start and stop delegates, to an
' invoker host whose monitors share that configuration. Both delegates of a host go through
' ThreadSafeAccessor with one shared token, so a start and a stop contend for the same access.
' Dispose tears down config, invoker host and controller in that order, each step isolated so one
' failure does not block the rest.
Imports ElvaRia.Upload.Service.Log

Imports System.Threading
Imports ElvaRia.Upload.Components

Imports System.Data.SqlClient

Imports FenviNor
Imports ElvaRia.Upload.Components.Diagnostics
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess

Namespace Controller.SyncProcess

	''' <summary>
	''' Owns the record-file upload job; StartMonitoring must run before any schedule trigger,
	''' because it creates the controller that the start delegate uses without a null check.
	''' </summary>
	Friend Class CvSyncRecordFileHost
		Implements IScheduledTaskHost

		Private Const CONTROLLER_ACCESS_TIMEOUT As Integer = 30000
		''' <summary>
		''' Passed to ThreadSafeAccessor on every acquire and return, so the start and stop
		''' delegates compete for the same access.
		''' </summary>
		Private controllerAccessToken As Integer
		Private hdlScheduleInvokerHost As CvSyncRecordFileInvokerHost
		Private hdlCtrlSyncRecordImage As CvSyncRecordFileControllerHost
		Private hdlScheduleConfig As CvScheduleConfigure

		Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring
			Try
				' Created first because the schedule configuration and the invoker host both
				' receive this same instance as ProcessHost.
				hdlCtrlSyncRecordImage = New CvSyncRecordFileControllerHost(BasicServiceProvider.Services)
				AddHandler hdlCtrlSyncRecordImage.ProcedureStarted, AddressOf CvSyncRecordImageControllerHost_OnProcedureStarted
				AddHandler hdlCtrlSyncRecordImage.ProcedureAborted, AddressOf CvSyncRecordImageControllerHost_OnProcedureAborted
				AddHandler hdlCtrlSyncRecordImage.ProcedureFinished, AddressOf CvSyncRecordImageControllerHost_OnProcedureFinished

				' The delegates capture this instance, so whatever invokes them acts on this
				' host's token and controller.
				hdlScheduleConfig = New CvScheduleConfigure With {
					.StartSyncScheduleDelegate = AddressOf StartProcessLicensedRecords,
					.StopSyncScheduleDelegate = AddressOf StopProcessLicensedRecords,
					.ProcessHost = hdlCtrlSyncRecordImage
					}
				hdlScheduleInvokerHost = New CvSyncRecordFileInvokerHost With {
					.ScheduleConfig = hdlScheduleConfig,
					.ProcessHost = hdlCtrlSyncRecordImage
					}
				' A failure anywhere above is logged and swallowed, leaving whatever fields were
				' already assigned for Dispose to clean up.
				hdlScheduleInvokerHost.StartMonitoring()
			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{4DF40426-B529-4F0B-94D8-B7B85A20519A}")
			End Try
		End Sub

		Private disposedValue As Boolean

		''' <summary>
		''' The disposing flag is not consulted; the same teardown runs either way. Each step has
		''' its own Try, so an exception is written to the console and the next step still runs.
		''' Only the invoker host and controller fields are cleared afterwards.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				Try
					If hdlScheduleConfig IsNot Nothing Then
						hdlScheduleConfig.Dispose()
					End If
				Catch ex As Exception
					Console.WriteLine(ex.ToString)
				End Try

				Try
					If hdlScheduleInvokerHost IsNot Nothing Then
						hdlScheduleInvokerHost.Dispose()
					End If
					hdlScheduleInvokerHost = Nothing
				Catch ex As Exception
					Console.WriteLine(ex.ToString)
				End Try

				Try
					If hdlCtrlSyncRecordImage IsNot Nothing Then
						hdlCtrlSyncRecordImage.Dispose()
					End If
					hdlCtrlSyncRecordImage = Nothing
				Catch ex As Exception
					Console.WriteLine(ex.ToString)
				End Try
			End If
			' Set outside the If, so later calls skip the teardown entirely.
			Me.disposedValue = True
		End Sub

#Region " IDisposable Support "
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

		Private Sub StartProcessLicensedRecords()
			Dim accessGained As Boolean = False

			Try
				' If the token is not obtained within CONTROLLER_ACCESS_TIMEOUT, the request is
				' dropped silently rather than retried.
				accessGained = ThreadSafeAccessor.AcquireAccess(controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
				If Not accessGained Then
					Return
				End If

				' The Running check keeps a second trigger from restarting a job that is already
				' in progress.
				If Not hdlCtrlSyncRecordImage.Running Then
					hdlCtrlSyncRecordImage.Start(Nothing)
				End If
			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{8D69EAB7-2DFE-47D4-BDAD-C50782079DC8}")
			Finally
				' Access is returned only when it was acquired, including when Start throws and
				' the error is logged.
				If accessGained Then
					ThreadSafeAccessor.ReturnAccess(controllerAccessToken)
				End If
			End Try
		End Sub

		Private Sub StopProcessLicensedRecords()
			Dim accessGained As Boolean = False

			Try
				accessGained = ThreadSafeAccessor.AcquireAccess(controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
				If Not accessGained Then
					Return
				End If

				' Unlike the start path, this tolerates a controller that was never created or was
				' cleared by Dispose.
				If hdlCtrlSyncRecordImage IsNot Nothing Then
					If hdlCtrlSyncRecordImage.Running Then
						hdlCtrlSyncRecordImage.Stop()
					End If
				End If
			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{19C7D099-4E89-433F-89BE-16A72D73F6BA}")
			Finally
				If accessGained Then
					ThreadSafeAccessor.ReturnAccess(controllerAccessToken)
				End If
			End Try
		End Sub

		Private Sub CvSyncRecordImageControllerHost_OnProcedureStarted(sender As Object, e As EventArgs)
			ServiceLog.RecordMessage(, "Start to upload record files (cover image and resource files)...", "{BF4B8B5D-E464-489F-9804-58017EDC4998}")
		End Sub

		Private Sub CvSyncRecordImageControllerHost_OnProcedureAborted(sender As Object, e As EventArgs)
			ServiceLog.RecordMessage(, "Uploading record files (cover image and resource files) operation was aborted.", "{6AC79392-330E-4BB5-844C-3E693F2D0390}")
		End Sub

		Private Sub CvSyncRecordImageControllerHost_OnProcedureFinished(sender As Object, e As EventArgs)
			ServiceLog.RecordMessage(, "Uploading record files (cover image and resource files) operation has finished.", "{812E1D60-3FC3-48D0-82E8-B8F349E5A236}")
		End Sub
	End Class

	''' <summary>
	''' Keeps every monitor it creates in controllerList so that Dispose can stop them all.
	''' </summary>
	Friend Class CvSyncRecordFileInvokerHost
		Implements IScheduleInvoker

		Private controllerList As New List(Of IScheduleInvoker)

		Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost
		Public Property ScheduleConfig As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig

		Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
			Try
				' The config monitor is registered before it starts; if its start throws, the
				' file-change monitor below is never created and the error is logged by the Catch.
				CreateScheduleInvoker(Of CvScheduleConfigMonitor).StartMonitoring()

				' Gets the same ProcessHost and ScheduleConfig as the config monitor, so both work
				' against the one controller and configuration.
				Dim fileChangeMonitor As New CvSyncRecordFileChangeMonitor(BasicServiceProvider.Services) With {
					.ProcessHost = Me.ProcessHost,
					.ScheduleConfig = Me.ScheduleConfig
				}
				controllerList.Add(fileChangeMonitor)
				fileChangeMonitor.StartMonitoring()

			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{A5E3FEB6-41F1-49DF-8260-49E4A4C98637}")
			End Try
		End Sub

		Private disposedValue As Boolean

		''' <summary>
		''' Stopping the monitors is the whole teardown, and it runs at most once because
		''' disposedValue is set afterwards.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				StopMonitoring() 'Ensure the sub-thread has been stopped.
			End If
			Me.disposedValue = True
		End Sub

#Region " IDisposable Support "
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

#Region " Private Sub "

		Private Sub StopMonitoring()
			Try
				' Each monitor is disposed in its own Try, so one failing monitor is logged and
				' the rest are still disposed.
				For Each controller As IScheduleInvoker In controllerList
					Try
						controller.Dispose()
					Catch ex As ThreadAbortException
						Throw
					Catch ex As Exception
						ServiceLog.RecordMessage(ex, , "{57F6A9FD-6CE5-42A8-952D-514CE6948A10}")
					End Try
				Next

				' Cleared after disposal so a second pass finds nothing left to dispose.
				controllerList.Clear()
			Catch
			End Try
		End Sub

		''' <summary>
		''' Needs a parameterless constructor. Properties are set in the initializer, and the
		''' instance is registered in controllerList before the caller starts it, so it is disposed
		''' even if its start fails.
		''' </summary>
		Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T
			Dim controller As New T() With{ _
			 .ScheduleConfig = Me.ScheduleConfig, _
			 .ProcessHost = Me.ProcessHost _
			 }
			controllerList.Add(controller)
			Return controller
		End Function

#End Region

	End Class

	''' <summary>
	''' Same structure as the record-file host, for the video sync job; StartMonitoring must precede
	''' any schedule trigger.
	''' </summary>
	Friend Class CvSyncProcessHost
		Implements IScheduledTaskHost

		Private Const CONTROLLER_ACCESS_TIMEOUT As Integer = 30000
		Private controllerAccessToken As Integer
		Private hdlScheduleInvokerHost As CvSyncProcessInvokerHost
		Private hdlSyncProcessHost As CvSyncProcessControllerHost
		Private hdlScheduleConfig As CvScheduleConfigure

		Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring
			Try
				hdlSyncProcessHost = New CvSyncProcessControllerHost(BasicServiceProvider.Services) 'use one Api object, otherwise login user session will be lost
				AddHandler hdlSyncProcessHost.ProcedureStarted, AddressOf SyncProcessHost_OnProcedureStarted
				AddHandler hdlSyncProcessHost.ProcedureAborted, AddressOf SyncProcessHost_OnProcedureAborted
				AddHandler hdlSyncProcessHost.ProcedureFinished, AddressOf SyncProcessHost_OnProcedureFinished

				hdlScheduleConfig = New CvScheduleConfigure With {
					.StartSyncScheduleDelegate = AddressOf StartSyncSchedule,
					.StopSyncScheduleDelegate = AddressOf StopSyncSchedule,
					.ProcessHost = hdlSyncProcessHost
					}
				hdlScheduleInvokerHost = New CvSyncProcessInvokerHost With {
					.ScheduleConfig = hdlScheduleConfig,
					.ProcessHost = hdlSyncProcessHost
					}
				hdlScheduleInvokerHost.StartMonitoring()
			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{A27585E6-150E-4C7D-BE04-DE14E5BB7A68}")
			End Try
		End Sub

		Private disposedValue As Boolean

		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				Try
					If hdlScheduleConfig IsNot Nothing Then
						hdlScheduleConfig.Dispose()
					End If
				Catch ex As Exception
					Console.WriteLine(ex.ToString)
				End Try

				Try
					If hdlScheduleInvokerHost IsNot Nothing Then
						hdlScheduleInvokerHost.Dispose()
					End If
					hdlScheduleInvokerHost = Nothing
				Catch ex As Exception
					Console.WriteLine(ex.ToString)
				End Try

				Try
					If hdlSyncProcessHost IsNot Nothing Then
						hdlSyncProcessHost.Dispose()
					End If
					hdlSyncProcessHost = Nothing
				Catch ex As Exception
					Console.WriteLine(ex.ToString)
				End Try
			End If
			Me.disposedValue = True
		End Sub

#Region " IDisposable Support "
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

#Region " Control monitoring service "

		''' <summary>
		''' Has no Catch, so an exception from Start reaches whatever invoked the delegate, after
		''' Finally has returned the token.
		''' </summary>
		Private Sub StartSyncSchedule()
			Dim accessGained As Boolean = False

			Try
				accessGained = ThreadSafeAccessor.AcquireAccess(controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
				If Not accessGained Then
					Return
				End If

				If Not hdlSyncProcessHost.Running Then
					hdlSyncProcessHost.Start(Nothing)
				End If
			Finally
				If accessGained Then
					ThreadSafeAccessor.ReturnAccess(controllerAccessToken)
				End If
			End Try
		End Sub

		Private Sub StopSyncSchedule()
			Dim accessGained As Boolean = False

			Try
				accessGained = ThreadSafeAccessor.AcquireAccess(controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)
				If Not accessGained Then
					Return
				End If

				If hdlSyncProcessHost IsNot Nothing Then
					If hdlSyncProcessHost.Running Then
						hdlSyncProcessHost.Stop()
					End If
				End If
			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, "Error occurred while stopping the sync scheduled task.", "{E9524D34-9C40-4aa7-9F24-DE9491FAC2D8}")
			Finally
				If accessGained Then
					ThreadSafeAccessor.ReturnAccess(controllerAccessToken)
				End If
			End Try
		End Sub

#End Region

#Region " Handle event "

		''' <summary>
		''' Global files are cleaned at every transition: start, abort and finish.
		''' </summary>
		Private Sub SyncProcessHost_OnProcedureStarted(sender As Object, e As EventArgs)
			CvCleaner.CleanGlobalFiles()
#If DEBUG Then
			ServiceLog.RecordMessage(, "Video upload process has started.", "{A8389F31-7ED8-460B-968B-59208A27C172}")
#End If
		End Sub

		Private Sub SyncProcessHost_OnProcedureAborted(sender As Object, e As EventArgs)
			Try
				CvCleaner.CleanGlobalFiles()
				' An abort carrying a real error logs its message and returns early, skipping the
				' next-schedule display. Thread aborts, cancellations and aborts without an
				' exception fall through to the generic message.
				If TypeOf (e) Is CvEventArgs Then
					Dim eventArgs As CvEventArgs = DirectCast(e, CvEventArgs)
					If eventArgs.Exception IsNot Nothing AndAlso Not TypeOf eventArgs.Exception Is ThreadAbortException AndAlso Not TypeOf eventArgs.Exception Is System.OperationCanceledException Then
						ServiceLog.RecordMessage(eventArgs.Exception, $"Video upload process was aborted. Reason: {eventArgs.Exception.Message}", "{C994FC90-697C-4383-A52F-933F32B90F30}")
						Return
					End If
				End If

				ServiceLog.RecordMessage(, "Video upload process was aborted.", "{5B2A3F04-B00C-417F-99D3-93916F80B77D}")

				' Relies on StartMonitoring having set hdlScheduleConfig; any failure here is
				' logged by the Catch below.
				Dim scheduleSettings = hdlScheduleConfig.ScheduleSettings
				If scheduleSettings IsNot Nothing Then
					hdlScheduleConfig.DisplayNextScheduleTime(scheduleSettings)
				End If
			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{C21CAD83-466C-4BE1-AF0E-78C6BA102DCD}")
			Finally
				' Runs even after the early Return above.
				GC.Collect()
			End Try
		End Sub

		''' <summary>
		''' There is no ThreadAbortException clause here, so the general Catch logs that exception
		''' too.
		''' </summary>
		Private Sub SyncProcessHost_OnProcedureFinished(sender As Object, e As EventArgs)
			Try
				CvCleaner.CleanGlobalFiles()
				ServiceLog.RecordMessage(, "Video upload process completed.", "{C3939802-EEC0-4c0c-B9FA-8F0DAF9FEEC9}")
				Dim scheduleSettings = hdlScheduleConfig.ScheduleSettings
				If scheduleSettings IsNot Nothing Then
					hdlScheduleConfig.DisplayNextScheduleTime(scheduleSettings)
				End If
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{502A1A2C-B4B8-4482-B15B-5CAE15CF60EF}")
			Finally
				GC.Collect()
			End Try
		End Sub

#End Region

	End Class

	''' <summary>
	''' Decides whether a licensed-record sync is needed by comparing current unlicensed, unsynced
	''' video ids with the ids remembered from the previous check.
	''' </summary>
	Friend Class CvSyncRecordChangeMonitor
		Inherits CvLibraryDatabaseFileChangeMonitor

		Private Const RECORD_LIST_ID As String = "{9E1A6D97-CBD0-43B2-97D3-C15F017EA2AC}"
		''' <summary>
		''' Holds the id set from the last check, with the three-hour valid period set when it is
		''' created.
		''' </summary>
		Private lastRecordIdList As Upload.Components.Controller.Database.NumberList

		''' <summary>
		''' Returns False after handing off to the base class, whose result is ignored, and also on
		''' error. Returns True when there is nothing new to hand off.
		''' </summary>
		Protected Overrides Function TryToStartSyncSchedule() As Boolean
			Dim startedSync As Boolean
			Try
				Dim allVideoList As Dictionary(Of Integer, CvdbRecord) = Nothing
				Using srcLibraryData As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
					srcLibraryData.LoadAllLibraryVideos(ClkPackage.ObjectType.Video, True)
					allVideoList = srcLibraryData.GetUnlicensedUnSyncVideoList()
				End Using

				' Dictionary keys are widened to Long to match the values stored in
				' lastRecordIdList.
				Dim videoIdList As List(Of Long) = (From kvp In allVideoList Select CType(kvp.Key, Long)).ToList

				If allVideoList.Count > 0 Then
					Dim shouldFindDiff As Boolean = False

					' Example: stored {5, 7}, current {5, 7, 9}. The list has changed, so it is
					' reset to {5, 7, 9}, the base sync starts and False is returned. A later
					' check that sees {5, 7, 9} again returns True until the stored list reports
					' expired.
					If IsListChanged(videoIdList, lastRecordIdList.GetValues()) Then 'check if the list has no change
						shouldFindDiff = True
					ElseIf lastRecordIdList.IsExpired() Then
						shouldFindDiff = True
					End If

					If shouldFindDiff Then
						lastRecordIdList.Initialize(videoIdList)
						MyBase.TryToStartSyncSchedule()
						startedSync = False
					Else
						startedSync = True
					End If
				Else
					' An empty result still overwrites the stored list, so ids that reappear later
					' count as a change.
					lastRecordIdList.Initialize(videoIdList)
					startedSync = True
				End If
			Catch ex As ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, "Unable to start licensed record sync process.", "{0253C2F6-5AE0-499F-965B-6F13421AF080}")
				startedSync = False
			End Try

			Return startedSync
		End Function

		Public Sub New(parentProvider As System.IServiceProvider)
			MyBase.new(parentProvider)

			' Assigned here so the list is set before any check that follows construction.
			lastRecordIdList = CreateNewRecordIdList()
		End Sub

		Private Function CreateNewRecordIdList() As Upload.Components.Controller.Database.NumberList
			' Every instance uses the same fixed identifier from RECORD_LIST_ID and names the list
			' after its runtime type.
			Dim list As New Upload.Components.Controller.Database.NumberList(New Guid(RECORD_LIST_ID)) With {
				.Name = Me.GetType().FullName,
				.ValidPeriod = New TimeSpan(hours:=3, minutes:=0, seconds:=0)
			}
			Return list
		End Function

	End Class

End Namespace
