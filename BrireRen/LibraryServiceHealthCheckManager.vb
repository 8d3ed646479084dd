' Tracks the library service's health as a set of status bits and refreshes them from a
' thread-pool wait that fires every 5 seconds, or sooner when CheckServiceHealth signals it. Each
' tick checks the download service manager's online endpoint state, if a manager has been
' assigned. Only every Nth tick tests Internet access with a web request, where N comes from the
' configured check interval. GetHealthStatus returns the combined bits, and -1 means no bit has
' been set or cleared yet.
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.Net
Imports ElvaRia.Library.DownloadService.Host

Public Class LibraryServiceHealthCheckManager
    Private Shared DEFAULT_WEBSITE As String = "http://www.videolibrary.example"
    Private Shared DEFAULT_HEALTH_STATUS_MONITORING_INTERVAL As Integer = 5 * 1000 '5 seconds 

    Private _healthStatus As Integer = -1
    Private _locker As Object = Nothing
    ''' <summary>
    ''' Serialises the callback, because the pool may start a new tick while the previous one is
    ''' still waiting on a slow web request.
    ''' </summary>
    Private _monitorLocker As Object = New Object()
    Private _waitObject As AutoResetEvent = Nothing
    Private _waitHandle As RegisteredWaitHandle = Nothing

    Private _pushToServicesManager As DownloadServiceLocalHostManager = Nothing


    Private _intervalCount As Integer = 1
    Private _currentIntervalCount As Integer = 1

    <CLSCompliant(False)> _
    Public Property PushToDownloadServiceManager() As DownloadServiceLocalHostManager
        Get
            Return _pushToServicesManager
        End Get
        Set(ByVal value As DownloadServiceLocalHostManager)
            _pushToServicesManager = value
        End Set
    End Property

    Public Sub New()
        _locker = New Object()
        _waitObject = New AutoResetEvent(False)

        ' Example: a setting of 12 gives 12000 ms, and 12000/5000 = 2.4 rounds up to 3, so the
        ' Internet test runs on every third tick. A setting of 0 or less falls back to 300000 ms,
        ' which is 60 ticks.
        Dim pingInterval As Integer = My.Settings.ServerHealthCheckInterval * 1000

        If pingInterval <= 0 Then
            pingInterval = 5 * 60 * 1000
        End If

        Dim numberCount As Double = pingInterval / DEFAULT_HEALTH_STATUS_MONITORING_INTERVAL
        _intervalCount = CInt(System.Math.Ceiling(numberCount))


        ' executeOnlyOnce is False, so the registration stays active and the callback repeats
        ' after each timeout or signal.
        _waitHandle = ThreadPool.RegisterWaitForSingleObject(_waitObject, _
                                                         New WaitOrTimerCallback(AddressOf Me.MonitorOnlineServicesHealthStatusCallBack), _
                                                         New Object(), _
                                                         DEFAULT_HEALTH_STATUS_MONITORING_INTERVAL, False)
    End Sub

    Public Function GetHealthStatus() As Integer
        Dim healthStat As Integer = -1

        SyncLock _locker
            healthStat = _healthStatus
        End SyncLock

        Return healthStat
    End Function

    Public Function CheckServiceHealth() As Boolean
        ' Setting the event runs the callback early, and that run still counts as one tick toward
        ' the Internet test.
        Return _waitObject.Set()
    End Function

    <CLSCompliant(False)> _
    Public Sub SetHealthStatus(ByVal status As ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus)
        SyncLock _locker
            ' -1 is first turned into 0, so the bit operations start from an empty set rather than
            ' from all bits on.
            If _healthStatus < 0 Then
                _healthStatus = 0
            End If

            Me._healthStatus = _healthStatus Or Convert.ToInt32(status)
        End SyncLock
    End Sub

    <CLSCompliant(False)> _
    Public Sub ClearHealthStatus(ByVal status As ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus)
        SyncLock _locker
            If _healthStatus < 0 Then
                _healthStatus = 0
            End If
            ' Clears only the given bits. With a status of 3 and a flag of 2, (Not 2) And 3 gives
            ' 1.
            Me._healthStatus = (Not Convert.ToInt32(status)) And Me._healthStatus
        End SyncLock
    End Sub

    Private Sub MonitorOnlineServicesHealthStatusCallBack(ByVal state As Object, ByVal timeout As Boolean)
        SyncLock _monitorLocker
        Try
            If Not _pushToServicesManager Is Nothing Then
                If _pushToServicesManager.IsOnlineCommonServiceError() Then
                    SetHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.OnlineServiceEndPointError)
                Else
                    ClearHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.OnlineServiceEndPointError)
                End If
            End If

            ' The counter starts at 1, so with an interval count of 1 the test runs on every tick.
            If _currentIntervalCount >= _intervalCount Then
                _currentIntervalCount = 1

                Dim proxy As IWebProxy = ProxyUtil.GetCurrentProxySettings()
                ' This sets the default proxy for web requests across the whole process, not only
                ' for this test.
                WebRequest.DefaultWebProxy = proxy

                If TestInternetConnection(proxy) Then
                    ClearHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.InternetConnectivityError)
                Else
                    SetHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.InternetConnectivityError)
                End If
            Else
                _currentIntervalCount += 1
            End If
        Catch ex As Exception
            ServerLog.Log(ex, "Error occurred while checking the Internet connectivity and various online service endpoint.")
        End Try
        End SyncLock
    End Sub

    Private Function TestInternetConnection(ByVal proxy As IWebProxy) As Boolean
        Dim connected As Boolean = False
        Dim url As String = Nothing
        Dim response As WebResponse = Nothing

        Try
            If String.IsNullOrEmpty(ElvaRia.Resources.LocalWebSite) Then
                url = DEFAULT_WEBSITE
            Else
                url = String.Format("http://{0}", ElvaRia.Resources.LocalWebSite)
            End If

            Dim req As WebRequest = WebRequest.Create(url)
            req.Proxy = proxy

            ' Any exception from creating or sending the request, including an error status from
            ' the server, leaves connected False. A response, when one was obtained, is closed in
            ' Finally.
            response = req.GetResponse()

            connected = True
        Catch ex As Exception
            ServerLog.Log(ex, "Error occurred while checking the Internet connectivity.")
        Finally
            If Not response Is Nothing Then
                response.Close()
                response = Nothing
            End If
        End Try

        Return connected
    End Function

End Class
