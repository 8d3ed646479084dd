' Stand-ins for the maker's online services: the local host of the online download service and the heartbeat
' the library server sends to ElvaRia Online. Those services cannot be reached from here: the host hosts nothing and
' reports the online end point as failing, the heartbeat sends nothing.

Namespace ElvaRia.Library.DownloadService.Host
    ''' <summary>Stand-in for the local host of the online download service: it hosts nothing and reports the online end point as failing.</summary>
    Public Class DownloadServiceLocalHostManager
        Implements IDisposable
        Public Sub New(ByVal services As IServiceProvider)
        End Sub
        Public Sub StartHosting()
        End Sub
        Public Function IsOnlineCommonServiceError() As Boolean
            Return True
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
Namespace ElvaRia.Heartbeat
    ''' <summary>Stand-in for the heartbeat to the maker's online service: it sends nothing.</summary>
    Public Class HeartbeatManager
        Public Sub New(ByVal services As IServiceProvider, ByVal customerCrmId As Integer, ByVal version As String, ByVal binaryDirPath As String,
                       ByVal scheduleManager As ElvaRia.Upload.Components.Data.Schedule.ScheduleManager, ByVal syncData As ElvaRia.Upload.Components.Data.Sync.SyncData,
                       ByVal serverAddress As String, ByVal dataSource As ElvaRia.Data.Local.DirectLibraryDataSource)
        End Sub
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Return New System.ComponentModel.Design.ServiceContainer(parentProvider)
        End Function
        Public Sub Start()
        End Sub
    End Class
End Namespace
