Imports System.ComponentModel.Design
Imports System.IO
Imports System.Net
Imports Xunit
Imports ElvaRia.HomeServer
Imports ElvaRia.Upload.Service
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Data.Schedule
Imports ElvaRia.Upload.Components.DataStore
Imports ElvaRia.Upload.Components.DataStore.Models

''' <summary>
''' The work loops of the online upload service (ElvaRiaUploadService) against the loopback replacement of the
''' Home service, its blob storage and API (stubs/ElvaRiaHomeServer).
''' </summary>
Public Class ElvaRiaUploadServiceLoopsTests

    ''' <summary>
    ''' Starts the replacement server on a free loopback port.
    ''' </summary>
    Private Shared Function StartServer() As HomeServer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim server As New HomeServer(String.Format("http://127.0.0.1:{0}/ElvaRiaHome/", port), Path.Combine(Path.GetTempPath(), "HomeServerTest_" & Guid.NewGuid().ToString("N")))
        server.AddAccount("adm1042", "secret")
        server.Start()
        Return server
    End Function

    ''' <summary>
    ''' The services the hosts register for their jobs, with the Home service client at the test
    ''' server.
    ''' </summary>
    Private Shared Function LoopServices(ByVal server As HomeServer) As ServiceContainer
        Dim services As New ServiceContainer()
        services.AddService(GetType(CvHomeUser), New CvHomeUser() With {.UserName = "adm1042", .Password = "secret", .Proxy = Nothing})
        services.AddService(GetType(ElvaRia.Upload.Components.Net.CvHomeAdmin), New ElvaRia.Upload.Components.Net.CvHomeAdmin() With {.Url = server.Prefix & "HomeService.asmx"})
        services.AddService(GetType(FileSyncManager), New FileSyncManager(services))
        Return services
    End Function

    ''' <summary>
    ''' The subtitle job in an application domain configured like the service (its own .config),
    ''' with the API address moved to the test server's port.
    ''' </summary>
    Private Shared Function ServiceDomainJobs(ByVal server As HomeServer) As LoopJobs
        Dim config = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElvaRiaOnlineUploadService.exe.config"))
        For Each setting In config.Root.Element("appSettings").Elements("add")
            setting.@value = setting.@value.Replace("http://127.0.0.1:8626/ElvaRiaHome/", server.Prefix)
        Next
        Dim configPath = Path.Combine(server.StoreDirPath, "service.config")
        config.Save(configPath)
        Dim domain = AppDomain.CreateDomain("UploadServiceLoops", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = configPath})
        Return CType(domain.CreateInstanceAndUnwrap(GetType(LoopJobs).Assembly.FullName, GetType(LoopJobs).FullName), LoopJobs)
    End Function

    ''' <summary>
    ''' Runs the subtitle step as the subtitle host sets it up.
    ''' </summary>
    Public Class LoopJobs
        Inherits MarshalByRefObject

        ''' <summary>Uploads the pending subtitles of one video; returns how many videos were pending.</summary>
        Public Function UploadSubtitles(ByVal storeDirPath As String, ByVal crmId As Integer, ByVal videoGuid As String, ByVal srtPath As String) As Integer
            Dim video As New ElvaRia.Data.Local.Models.CvVideo With {.ID = 5, .VideoGuid = videoGuid}
            video.Subtitles.Add(New ElvaRia.Data.Local.Models.CvSubtitle With {.ChapterNumber = 1, .Checksum = "A1", .FilePath = srtPath})
            Dim store As New LiteDbDataStore(New LiteDbRepositoryFactory(storeDirPath, "syncdata.db"), DataStoreContext.Home)
            Dim uploader As New ElvaRia.Upload.Components.Net.Upload.Subtitles.SubtitleUploader(crmId, ElvaRia.Library.Api.Client.Controllers.Factories.HomeApiClientFactory.CreateServiceClient(Nothing), store)
            Dim pending = uploader.GetSubtitlePendingVideos(New List(Of ElvaRia.Data.Local.Models.CvVideo) From {video})
            For Each v In pending
                uploader.Upload(v)
            Next
            Return pending.Count
        End Function
    End Class

    <Fact>
    Public Sub UploadedChapterReachesTheServerWithItsBytes()
        Using server = StartServer()
            Dim source = Path.Combine(server.StoreDirPath, "chapter.mp4")
            Dim bytes(5 * 1024 * 1024) As Byte
            Dim random As New Random(7)
            random.NextBytes(bytes)
            File.WriteAllBytes(source, bytes)
            Dim checksum = Guid.NewGuid().ToString("N").ToUpperInvariant()
            Dim services = LoopServices(server)
            Dim finished As Boolean = False
            Dim processor As New Files.AzureUploadProcessor(services) With {.SourceFilePath = source, .FileChecksum = checksum, .DataLocation = DataLocations.Azure}
            AddHandler processor.ProcedureFinished, Sub(s, e) finished = True

            processor.StartWithoutThread()

            Assert.True(finished)
            Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(server.StoreDirPath, "blobs", "azure", checksum & ".mp4")))
            Assert.True(services.GetService(Of FileSyncManager)().IsDataSync(checksum, True, DataLocations.Azure))
        End Using
    End Sub

    <Fact>
    Public Sub VerifyFindsAChapterWhoseUploadIsMissing()
        Using server = StartServer()
            Dim syncManager = LoopServices(server).GetService(Of FileSyncManager)()
            Dim checksum = Guid.NewGuid().ToString("N").ToUpperInvariant()
            syncManager.SaveDataSyncInfoToXml(checksum, DataLocations.Azure)

            Assert.True(syncManager.IsDataSync(checksum, False, DataLocations.Azure))
            ' The server does not hold it: the remote check finds it missing.
            Assert.False(syncManager.IsDataSync(checksum, True, DataLocations.Azure))
        End Using
    End Sub

    <Fact>
    Public Sub SubtitleUploadSendsTheSrtOnce()
        Using server = StartServer()
            Dim srtPath = Path.Combine(server.StoreDirPath, "chapter1.srt")
            Dim srt = "1" & vbCrLf & "00:00:01,000 --> 00:00:02,500" & vbCrLf & "Hello" & vbCrLf
            File.WriteAllText(srtPath, srt)
            Dim videoGuid = Guid.NewGuid().ToString()
            Dim jobs = ServiceDomainJobs(server)

            Assert.Equal(1, jobs.UploadSubtitles(server.StoreDirPath, 1042, videoGuid, srtPath))

            Assert.Equal(srt, File.ReadAllText(Path.Combine(server.StoreDirPath, "subtitles", "1042", videoGuid.ToUpperInvariant(), "1.srt")))
            ' What was sent is kept in the sync store: nothing is pending any more.
            Assert.Equal(0, jobs.UploadSubtitles(server.StoreDirPath, 1042, videoGuid, srtPath))
        End Using
    End Sub

    <Fact>
    Public Sub RecordSyncTheServerRefusesIsNotRecordedAsSynced()
        Using server = StartServer()
            Dim services = LoopServices(server)
            services.GetService(Of CvHomeUser)().Password = "wrong"
            Dim syncManager As New RecordSyncManager(services)
            Using package As New FenviNor.ClkPackage With {.ID = 73, .Title = Guid.NewGuid().ToString()}
                Assert.Equal(Guid.Empty, syncManager.SyncRecord(package, False))
                Assert.False(syncManager.IsRecordSync(73, package.MetaValue))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SyncStoreKeepsAndReloadsItsEntries()
        Dim dir = Path.Combine(Path.GetTempPath(), "SyncStoreTest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim store As New LiteDbDataStore(New LiteDbRepositoryFactory(dir, "syncdata.db"), DataStoreContext.Home)
        store.Set(StructureSyncMetadata.StructureSyncKey, New StructureSyncMetadata With {.Checksum = "5F2C"})

        Dim reopened As New LiteDbDataStore(New LiteDbRepositoryFactory(dir, "syncdata.db"), DataStoreContext.Home)
        Assert.Equal("5F2C", reopened.Get(Of StructureSyncMetadata)(StructureSyncMetadata.StructureSyncKey).Checksum)
        Assert.True(File.Exists(Path.Combine(dir, "syncdata.db")))
        ' Each context keeps its own entries.
        Assert.Null(New LiteDbDataStore(New LiteDbRepositoryFactory(dir, "syncdata.db"), DataStoreContext.SyncProcess).Get(Of StructureSyncMetadata)(StructureSyncMetadata.StructureSyncKey))
    End Sub

    <Fact>
    Public Sub ScheduleStartsALoopAtItsTimeAndNotBefore()
        Dim started As Integer = 0, stopped As Integer = 0
        Using configure As New CvScheduleConfigure() With {
                .ProcessHost = New Controller.CvProcessControllerHost(Nothing),
                .StartSyncScheduleDelegate = Sub() started += 1,
                .StopSyncScheduleDelegate = Sub() stopped += 1}
            Dim now = Date.Now
            Dim later = now.AddMinutes(30)
            ' Near midnight, a window that ended earlier today stands in for one yet to come.
            If later.Date <> now.Date Then later = now.AddHours(-2)
            Dim notYet As New ScheduleSettings With {.Frequency = ScheduleFrequency.EveryDay}
            notYet.ScheduleItems(now.DayOfWeek) = New ScheduleItem With {.StartTime = later, .Duration = 1}

            configure.UpdateSyncState(notYet)
            Assert.Equal(0, started)
            Assert.Equal(1, stopped)

            Dim allDay As New ScheduleSettings With {.Frequency = ScheduleFrequency.EveryDay}
            allDay.ScheduleItems(now.DayOfWeek) = New ScheduleItem With {.StartTime = now.Date, .Duration = 24}
            configure.UpdateSyncState(allDay)
            Assert.Equal(1, started)
            Assert.Equal(1, stopped)
        End Using
    End Sub

    <Fact>
    Public Sub ChapterUploadIsCancelledWhenTheServerCannotBeReached()
        ' A loopback port that nothing listens on: every call to the Home service is a network error.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim aborted As New Threading.ManualResetEvent(False)
        Dim failure As Exception = Nothing
        Using controller As New Controller.FileAccess.CvUploadController(New ServiceContainer())
            controller.GetService(Of ElvaRia.Upload.Components.Net.CvHomeAdmin)().Url = String.Format("http://127.0.0.1:{0}/ElvaRiaHome/HomeService.asmx", port)
            ' With nothing left to upload it would go on to the library database (Jet): keep looping instead.
            AddHandler controller.ProcedureAborting, Sub(s, e) e.Cancelled = True
            AddHandler controller.ProcedureAborted, Sub(s, e)
                                                        failure = CType(e, FenviNor.CvEventArgs).Exception
                                                        aborted.Set()
                                                    End Sub
            CvSyncState.GetSyncState.ConvertedFiles.Add("6C1F0E3A", New FenviNor.ClkPackage.AttachedFile With {.ID = 4, .RecordID = 2, .Path = "chapter.mp4"})

            controller.Start(Nothing)

            ' After its retries the upload gives up the run instead of counting the chapter as sent.
            Assert.True(aborted.WaitOne(30000))
            Assert.IsType(Of OperationCanceledException)(failure)
        End Using
    End Sub

    <Fact>
    Public Sub RecordFilesRunWithoutItsDatabaseIsAbortedAndKeepsTheLastSyncTime()
        Dim syncData As New ElvaRia.Upload.Components.Data.Sync.SyncData()
        Dim lastSync = syncData.ReadLastSyncDateTimeUTC()
        Dim databasePath = CvSyncState.LibraryInfo.DatabasePath
        ' The library database is not there, so the record list cannot be loaded.
        CvSyncState.LibraryInfo.DatabasePath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "CVDB.mdb")
        Try
            Dim ended As New Threading.ManualResetEvent(False)
            Dim aborted As Boolean = False
            Using host As New Controller.SyncProcess.CvSyncRecordFileControllerHost(Nothing)
                AddHandler host.ProcedureAborted, Sub(s, e)
                                                      aborted = True
                                                      ended.Set()
                                                  End Sub
                AddHandler host.ProcedureFinished, Sub(s, e) ended.Set()

                host.Start(Nothing)

                Assert.True(ended.WaitOne(30000))
                Assert.True(aborted)
            End Using
            Assert.Equal(lastSync, syncData.ReadLastSyncDateTimeUTC())
        Finally
            CvSyncState.LibraryInfo.DatabasePath = databasePath
        End Try
    End Sub

    <Fact>
    Public Sub ScheduleEditedAgainAfterAReloadIsReloaded()
        Dim schedulePath = Path.Combine(Path.GetTempPath(), "ScheduleTest_" & Guid.NewGuid().ToString("N"), "Schedule.xml")
        Dim manager As New ScheduleManager()
        manager.SetScheduleSettings(New ScheduleSettings With {.Frequency = ScheduleFrequency.Never}, schedulePath)
        Dim registeredPath = ScheduleManager.GetScheduleFilePath()
        ScheduleManager.SetScheduleFilePath(schedulePath)
        Try
            Using configure As New CvScheduleConfigure()
                Assert.Equal(ScheduleFrequency.Never, configure.ScheduleSettings.Frequency)
                manager.SetScheduleSettings(New ScheduleSettings With {.Frequency = ScheduleFrequency.WeekDay}, schedulePath)
                File.SetLastWriteTime(schedulePath, Date.Now.AddMinutes(-2))
                configure.UpdateScheduleSettings()
                Assert.Equal(ScheduleFrequency.WeekDay, configure.ScheduleSettings.Frequency)

                ' A second edit before the next check.
                manager.SetScheduleSettings(New ScheduleSettings With {.Frequency = ScheduleFrequency.DayOff}, schedulePath)
                File.SetLastWriteTime(schedulePath, Date.Now.AddMinutes(-1))
                configure.UpdateScheduleSettings()
                Assert.Equal(ScheduleFrequency.DayOff, configure.ScheduleSettings.Frequency)
            End Using
        Finally
            ScheduleManager.SetScheduleFilePath(registeredPath)
        End Try
    End Sub

    <Fact>
    Public Sub VideoOf720LinesIsPlacedInThe720Tier()
        Dim video = Path.Combine(Path.GetTempPath(), "Video720_" & Guid.NewGuid().ToString("N") & ".mp4")
        Using ffmpeg = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -f lavfi -i testsrc=size=1280x720:rate=25 -t 0.2 -c:v libx264 -preset ultrafast """ & video & """") With {.UseShellExecute = False})
            ffmpeg.WaitForExit()
        End Using

        Assert.Equal(DataLocations.Q720, CvSyncState.GetSyncState().GetVideoFileDataLocation(video))
    End Sub

    <Fact>
    Public Sub ChapterUploadWhoseSyncStatusCannotBeSavedIsReportedAborted()
        Using server = StartServer()
            Dim source = Path.Combine(server.StoreDirPath, "chapter.mp4")
            File.WriteAllBytes(source, New Byte(1023) {})
            ' No sync manager: the upload goes through, but its sync status cannot be saved.
            Dim services As New ServiceContainer()
            services.AddService(GetType(CvHomeUser), New CvHomeUser() With {.UserName = "adm1042", .Password = "secret", .Proxy = Nothing})
            services.AddService(GetType(ElvaRia.Upload.Components.Net.CvHomeAdmin), New ElvaRia.Upload.Components.Net.CvHomeAdmin() With {.Url = server.Prefix & "HomeService.asmx"})
            Dim aborted As Boolean = False
            Dim processor As New Files.AzureUploadProcessor(services) With {.SourceFilePath = source, .FileChecksum = "5E0C17AA", .DataLocation = DataLocations.Azure}
            AddHandler processor.ProcedureAborted, Sub(s, e) aborted = True

            processor.StartWithoutThread()

            Assert.True(aborted)
        End Using
    End Sub

End Class
