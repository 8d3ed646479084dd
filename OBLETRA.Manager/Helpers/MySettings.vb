' Saves settings and, when a value really changes and Notify is True, announces the change and
' restarts each service named in the comma-separated AppService list. RestartService stops a
' service only if it is running or start-pending, waits up to 30 seconds for it to stop, then
' starts it again.
Option Strict On
Option Explicit On

Imports System.ServiceProcess

Namespace Helpers
Public Class MySettings

    Public Shared Sub SetSetting(ByVal Key As enumSettings, ByVal Value As String, Optional ByVal Notify As Boolean = True)

        Dim m As New ElvaRia.Components.Configuration.Storage.Storage

        Dim prev As String = m.GetSetting(Key, "")
        ' An unchanged value returns before saving, so no notification or restart happens.
        If prev = Value Then Exit Sub

        Call m.SaveSetting(Key, Value)

        If Notify Then
            ElvaRia.Components.Configuration.Notifier.SettingChanged(Key, Value)

            Dim AppServs As String() = AppService.Split(","c)
            For Each serv As String In AppServs
                RestartService(serv)
            Next
        End If

    End Sub

    Public Shared Sub RestartService(ByVal ServiceName As String)

        Using sc As New ServiceController(ServiceName)
        If sc Is Nothing Then Exit Sub

        Select Case sc.Status
            Case ServiceControllerStatus.Running, ServiceControllerStatus.StartPending
                sc.Stop()
            Case Else
                Exit Sub
        End Select

        ' WaitForStatus throws a TimeoutException if the service has not stopped within 30
        ' seconds, so Start is then never reached.
        sc.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 30))
        sc.Start()
        End Using

    End Sub

End Class
End Namespace
