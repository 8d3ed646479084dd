' Declares shared enums and delegate signatures for time-server choice, application source,
' asynchronous Boolean work, tuner time sync and time-service exit callbacks.
Imports System.ServiceProcess
Imports System.Management
Imports Microsoft.VisualBasic
Namespace CalbeVex

''' <summary>
''' Explicit values 0 to 4 keep stored or compared integers stable even if members are reordered.
''' </summary>
Public Enum TimeServerType
	[Global] = 0
	UserDefined = 1
	WAN_ADDC = 2
	LAN_ADDC = 3
	NO_SYNC = 4
End Enum

Public Enum AppSrc
    CV247Installer
    CV247Upgrader
    CV247ConfigTool
    CV247RecordService
End Enum

Public Delegate Function CV247AsyncDelegate() As Boolean
Public Delegate Function CV247SyncWithTimeServerAsyncDelegate(ByVal tunerInstance As Integer) As TimeServerSyncResult

Public Delegate Sub WindowsTimeServiceExitEvent(ByVal exitCode As Integer, ByVal msg As String)

End Namespace
