' Owns the schedule invokers of the sync process. StartMonitoring creates a record change monitor
' and a schedule configuration monitor, hands each the shared ScheduleConfig and ProcessHost,
' records them in controllerList, and starts them. Both properties need to be set before
' StartMonitoring, since they are copied at creation. Dispose stops monitoring by disposing every
' recorded invoker.
Imports ElvaRia.Upload.Service.Log

Namespace Controller.SyncProcess
	Friend Class CvSyncProcessInvokerHost
		Implements IScheduleInvoker

		''' <summary>
		''' Invokers created by this host, kept so StopMonitoring can dispose them and then clear
		''' the list.
		''' </summary>
		Private controllerList As List(Of IScheduleInvoker)
		Private disposedValue As Boolean

#Region " Public properties "
		Private _ScheduleConfig As CvScheduleConfigure
		Public Property ScheduleConfig() As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig
			Get
				Return _ScheduleConfig
			End Get
			Set(ByVal value As CvScheduleConfigure)
				_ScheduleConfig = value
			End Set
		End Property

		Private _ProcessHost As CvProcessControllerHost
		Public Property ProcessHost() As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost
			Get
				Return _ProcessHost
			End Get
			Set(ByVal value As CvProcessControllerHost)
				_ProcessHost = value
			End Set
		End Property
#End Region

#Region " Public Methods "
		Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
			Try
				Dim recordMonitor As New CvSyncRecordChangeMonitor(BasicServiceProvider.Services) With {
					.ProcessHost = Me.ProcessHost,
					.ScheduleConfig = Me.ScheduleConfig
				}
				' The monitor is registered before it starts, so it is still disposed if its start
				' throws.
				Me.controllerList.Add(recordMonitor)
				recordMonitor.StartMonitoring()

				' CreateScheduleInvoker also registers the new monitor in controllerList.
				Dim monitor As CvScheduleConfigMonitor = Me.CreateScheduleInvoker(Of CvScheduleConfigMonitor)()
				monitor.StartMonitoring()
			Catch ex As Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{00FF364A-C089-444B-95BE-91F0BFCB3A0E}")
			End Try
		End Sub
#End Region

		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				Me.StopMonitoring()
			End If
			Me.disposedValue = True
		End Sub
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

#Region " Private Methods "
		Public Sub New()
			MyBase.New()
			Me.controllerList = New List(Of IScheduleInvoker)
		End Sub

		Private Sub StopMonitoring()
			Try
				' Each dispose has its own Try, so one failure does not skip the rest. The outer
				' Catch swallows anything else, including a failure in Clear.
				For Each content As IScheduleInvoker In Me.controllerList
					Try
						content.Dispose()
					Catch ex As Threading.ThreadAbortException
						Throw
					Catch ex As Exception
						ServiceLog.RecordMessage(ex, , "{F7A0D022-C8D0-489B-98C8-3B41B1947935}")
					End Try
				Next
				Me.controllerList.Clear()
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Needs a parameterless constructor. It copies both shared properties onto the new
		''' invoker, returns it through the function name, and registers it for disposal.
		''' </summary>
		Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T
			Dim controller As T = Activator.CreateInstance(Of T)()

			controller.ScheduleConfig = Me.ScheduleConfig
			controller.ProcessHost = Me.ProcessHost
			CreateScheduleInvoker = controller

			Me.controllerList.Add(controller)
		End Function

#End Region

	End Class
End Namespace
