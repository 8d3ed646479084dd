' Builds one shared service container, chained to a parent provider, from which the service's
' components resolve their dependencies. InitializeService must run before Services is read,
' because until then Services returns Nothing. Components are created and registered one at a
' time, and many of them receive the container itself in their constructor. While it is being
' built, each such component can resolve only the services added above it. The web proxy is
' registered only when the home user supplies one, so code that resolves IWebProxy must handle
' Nothing.
Imports System.ComponentModel.Design

Imports ElvaRia.Upload.Accelerate.Services.Controllers
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller.Files
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Components.DataStore
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Service.Log


Friend Class BasicServiceProvider

    ''' <summary>
    ''' Stays Nothing until InitializeService runs. Calling InitializeService again replaces the
    ''' container and every registration in it.
    ''' </summary>
    Private Shared baseService As ServiceContainer

    Public Shared ReadOnly Property Services() As IServiceProvider
        Get
            Return baseService
        End Get
    End Property

    Public Shared Sub InitializeService(parentProvider As IServiceProvider)
        ' Any service type not added to this container is looked up in parentProvider, through
        ' ServiceContainer's fallback to its parent.
        baseService = New ServiceContainer(parentProvider)

        Dim dbPath As String = CvSyncState.LibraryInfo.DatabasePath()
        Dim dataPath As String = CvSyncState.LibraryInfo.BinaryDataPath()
        Dim cacheDataPath As String = CvSyncState.LibraryInfo.LocalCacheDataPath()
        ' Choosing the cache path: Nothing falls back to the binary data path without a message,
        ' while an empty string falls back and logs a message. For example, "" becomes dataPath
        ' plus one log entry, and "D:\cache" is kept as it is.
        If cacheDataPath Is Nothing Then
            cacheDataPath = dataPath
        ElseIf cacheDataPath.Length <= 0 Then
            cacheDataPath = dataPath
            RecordMessage(Nothing, "Failed to retrieve the local cache data path, thus fall back to use Library Server's data path.", "{75C17FFE-BF86-4C63-8857-0225BB522240}")
        End If

        '1. Create IDisplayer, always empty.
        Dim displayer As IDisplayer = New EmptyIDisplayer()
        ' ServiceContainer.AddService throws ArgumentException when a type is already registered,
        ' so each type below may be added only once per container.
        baseService.AddService(GetType(IDisplayer), displayer)

        '1. Create CvCrypto
        Dim clickCrypto As FenviNor.CvCrypto = New FenviNor.CvCrypto()
        baseService.AddService(GetType(FenviNor.CvCrypto), clickCrypto)

        '2. Create CvCalculator
        Dim clickCalculator As FenviNor.CvCalculator = New FenviNor.CvCalculator()
        baseService.AddService(GetType(FenviNor.CvCalculator), clickCalculator)

        '3. Create FileSyncManager
        Dim syncManager As FileSyncManager = New FileSyncManager(baseService)
        ' These managers receive the container while it is still being filled. During construction
        ' they can find only the services added above them, so reordering these blocks changes
        ' what they see.
        baseService.AddService(GetType(FileSyncManager), syncManager)

        '4. Create BrokenDataManager
        Dim brokenManager As BrokenDataManager = New BrokenDataManager(baseService)
        baseService.AddService(GetType(BrokenDataManager), brokenManager)

        '5. Create CacheDataManager
        Dim cacheManager As CacheDataManager = New CacheDataManager(baseService)
        baseService.AddService(GetType(CacheDataManager), cacheManager)

        '6. Create DataManager
        Dim fileInfoManager As VideoFileInfoManager = New VideoFileInfoManager(baseService)
        baseService.AddService(GetType(VideoFileInfoManager), fileInfoManager)

        '7. Create a FileInfoController
        Dim fileInfoController As VideoFileInfoController = New VideoFileInfoController(baseService)
        baseService.AddService(GetType(VideoFileInfoController), fileInfoController)

        '8. Create a RecordResolution Resolver.
        Dim resolutionResolver As New RecordResolutionResolver(baseService)
        baseService.AddService(GetType(RecordResolutionResolver), resolutionResolver)

        '8b. Create a RecordResolution Analyzer.
        Dim resolutionAnalyzer As New RecordResolutionAnalyzer(baseService)
        baseService.AddService(GetType(RecordResolutionAnalyzer), resolutionAnalyzer)

        '9a. Create a Log System
        Dim logWriter As ElvaRia.Upload.Accelerate.ILogWriter = New AcceleratorLogWriter()
        baseService.AddService(GetType(ElvaRia.Upload.Accelerate.ILogWriter), logWriter)
        ' The accelerator's cache manager is built on cacheDataPath as resolved above: the local
        ' cache path, or the binary data path when that is missing or empty.
        Dim acceleratorCacheManager As ElvaRia.Upload.Accelerate.ICacheDataManager =
        CacheDataManagerFactory.CreateLocalCacheDataManager(baseService, cacheDataPath)
        baseService.AddService(GetType(ElvaRia.Upload.Accelerate.ICacheDataManager), acceleratorCacheManager)

        '9. Create CvHomeUser.
        Dim homeUser As New CvHomeUser()
        baseService.AddService(GetType(CvHomeUser), homeUser)

        ' The proxy comes from the home user. CvHomeAdmin is given the same value directly below,
        ' even when it is Nothing, whereas the container holds it only when it is non-null.
        Dim webProxy As System.Net.IWebProxy = homeUser.Proxy()
        If webProxy IsNot Nothing Then
            baseService.AddService(GetType(System.Net.IWebProxy), webProxy)
        End If

        Dim homeAdmin As CvHomeAdmin = New CvHomeAdmin() With {
        .Proxy = webProxy
        }
        baseService.AddService(GetType(CvHomeAdmin), homeAdmin)

        '10. Create CvHomeCalculator.
        Dim homeCalculator As New CvHomeCalculator(homeUser)
        baseService.AddService(GetType(CvHomeCalculator), homeCalculator)

        ' Online Data Store service.
        Dim repoFactory As ILiteDbRepositoryFactory = New LiteDbRepositoryFactory(GetDataStoreDirectory(), "syncdata.db")
        baseService.AddService(GetType(ILiteDbRepositoryFactory), repoFactory)

    End Sub

    ''' <summary>
    ''' Returns the Data folder under the service's own directory (under Mono the process's main
    ''' module is the runtime, not the service), creating the folder if it does not exist.
    ''' </summary>
    Private Shared Function GetDataStoreDirectory() As String
        ' BaseDirectory does not depend on the process's current directory, so the Data folder
        ' always resolves to the same place.
        Dim directoryPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        If Not System.IO.Directory.Exists(directoryPath) Then
            System.IO.Directory.CreateDirectory(directoryPath)
        End If
        Return directoryPath
    End Function

End Class
