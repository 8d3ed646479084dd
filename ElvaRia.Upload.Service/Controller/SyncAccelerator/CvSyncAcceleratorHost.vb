Imports System.ComponentModel.Design

Namespace Controller.SyncAccelerator
    ''' <summary>
    ''' Hosts the services the upload accelerator works with: its log writer and local cache
    ''' manager, taken from the service's shared services.
    ''' </summary>
    Friend Class CvSyncAcceleratorHost
        Implements IDisposable

        Private ReadOnly services As ServiceContainer

        Public Sub New(ByVal parentProvider As IServiceProvider)
            services = New ServiceContainer(parentProvider)
        End Sub

        ''' <summary>
        ''' Makes sure the log writer and the cache manager are there; with logStart, notes it
        ''' in the log.
        ''' </summary>
        Public Sub InitializeMajorServices(ByVal logStart As Boolean)
            If services.GetService(GetType(ElvaRia.Upload.Accelerate.ILogWriter)) Is Nothing Then
                services.AddService(GetType(ElvaRia.Upload.Accelerate.ILogWriter), New AcceleratorLogWriter())
            End If
            If services.GetService(GetType(ElvaRia.Upload.Accelerate.ICacheDataManager)) Is Nothing Then
                services.AddService(GetType(ElvaRia.Upload.Accelerate.ICacheDataManager),
                    ElvaRia.Upload.Accelerate.Services.Controllers.CacheDataManagerFactory.CreateLocalCacheDataManager(services, CvSyncState.LibraryInfo.LocalCacheDataPath))
            End If
            If logStart Then Log.ServiceLog.RecordMessage(Nothing, "Sync accelerator services initialized.", "{F2B8D4A6-9C1E-4E73-A5B0-3E7C1D9F6A28}")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            services.Dispose()
        End Sub
    End Class
End Namespace
