Imports System.IO
Imports System.Reflection
Imports ElvaRia.Data.Local
Imports FenviNor
Imports ElvaRia.License
Imports ElvaRia.License.Validator
Imports Xunit

Public Class ElvaRiaLibrariesTests

    Private Shared Function NewLicenceDir(ByVal licenceXml As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "h21lic_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        If licenceXml IsNot Nothing Then File.WriteAllText(Path.Combine(dir, "activation.cvlic"), licenceXml)
        Return dir
    End Function

    Private Shared Function NewLibrary() As FenviNor.ElvaRiaVideo
        Dim ds As New FenviNor.ElvaRiaVideo With {.EnforceConstraints = False}
        Dim row = ds.CV_Videos.NewCV_VideosRow()
        row.ID = 7 : row.LicenseKey = "K7"
        ds.CV_Videos.AddCV_VideosRow(row)
        Return ds
    End Function

    Private Shared Function Validate(ByVal dir As String, ByRef aborted As ContentValidationEventArgs) As LocalLicenceRepository
        Dim licensee As New CustomInfo With {.SchoolName = "Test School"}
        Dim repository As New LocalLicenceRepository With {.Licensee = licensee, .LicenceDirPath = dir}
        Dim validator As New LocalContentValidator With {.Licensee = licensee, .DataSource = NewLibrary(), .LicenceRepository = repository}
        Dim abortedArgs As ContentValidationEventArgs = Nothing
        AddHandler validator.ProcessAborted, Sub(s, e) abortedArgs = e
        AddHandler validator.ProcessCompleted, Sub(s, e) Assert.True(False, "a licence the server refuses must not validate")
        validator.Run()
        aborted = abortedArgs
        Return repository
    End Function

    <Fact>
    Public Sub ContentLicenceTheServerRefusesAbortsValidation()
        ' A well-formed activation licence file still needs the licence server, whose stand-in refuses.
        Dim data As New ActivateData With {.CustomInfo = New CustomInfo With {.Key = "ABCD-1234"}}
        Dim dir = NewLicenceDir(data.ToXElement().ToString())
        Dim aborted As ContentValidationEventArgs = Nothing
        Dim repository = Validate(dir, aborted)
        Assert.IsType(Of LicenseException)(aborted.Exception)
        Assert.Equal(1, repository.InvalidLicenceFiles.Count)
        Assert.Empty(repository.GetActivationData())
    End Sub

    <Fact>
    Public Sub CorruptedOrMissingLicenceFileAbortsValidation()
        Dim aborted As ContentValidationEventArgs = Nothing
        Dim repository = Validate(NewLicenceDir("not a licence"), aborted)
        Assert.Equal("The licence file is corrupted.", aborted.Exception.Message)
        Assert.Equal(1, repository.CorruptedLicenceFiles.Count)
        Validate(NewLicenceDir(Nothing), aborted)
        Assert.Equal("No licence file was found.", aborted.Exception.Message)
    End Sub

    <Fact>
    Public Sub ProductValidatorAndLicenserRefuseWithoutTheServer()
        Dim data As New ActivateData With {.CustomInfo = New CustomInfo With {.Key = "ABCD-1234"}}
        Dim repository As New LocalLicenceRepository With {.LicenceDirPath = NewLicenceDir(data.ToXElement().ToString())}
        Dim validator As New LocalProductValidator With {.Licensee = New CustomInfo With {.SchoolName = "Test School"}, .LicenceRepository = repository}
        Dim aborted As ProductValidationEventArgs = Nothing
        AddHandler validator.ProcessAborted, Sub(s, e) aborted = e
        validator.Run()
        Assert.IsType(Of LicenseException)(aborted.Exception)
        Assert.Null(aborted.Results)

        Dim library = NewLibrary()
        Assert.Empty(LocalContentLicenser.LicenseContent("ABCD-1234", library))
        Assert.Equal("K7", library.CV_Videos.FindByID(7).LicenseKey)
    End Sub

    ''' <summary>The publisher's main window as MellaLixTests makes it (one per process: it registers its services under a fixed key).</summary>
    Private Shared Function PublisherWindow() As MellaLix.LibraryMain
        Return CType(GetType(MellaLixTests).GetField("MainWindow", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Lazy(Of MellaLix.LibraryMain)).Value
    End Function

    ''' <summary>A video record in the publisher's data source with one chapter file under its binary folder's Files.</summary>
    Private Shared Function AddVideo(ByVal source As DirectLibraryDataSource, ByVal id As Integer, ByVal homeStatus As Integer) As String
        Dim record = source.RawData.CV_Videos.NewCV_VideosRow()
        record.ID = id : record.HomeStatus = homeStatus : record.ObjectTypeID = ClkPackage.ObjectType.Video
        source.RawData.CV_Videos.AddCV_VideosRow(record)
        Dim chapter = source.RawData.CV_VideoChapters.NewCV_VideoChaptersRow()
        chapter.ID = id * 10 : chapter.VideoID = id : chapter.FileExtension = ".mp4"
        source.RawData.CV_VideoChapters.AddCV_VideoChaptersRow(chapter)
        Dim chapterFile = Path.Combine(Directory.CreateDirectory(Path.Combine(source.BinaryDirPath, "Files")).FullName, chapter.ID & ".mp4")
        File.WriteAllText(chapterFile, "chapter")
        Return chapterFile
    End Function

    ''' <summary>The resync menu's check (UiController.DoesBinaryContentExists), which also starts the removal of a ready record.</summary>
    Private Shared Function BinaryContentExists(ByVal main As MellaLix.LibraryMain, ByVal id As Integer) As Boolean
        Dim record As New CvdbRecord With {.ID = id}
        Dim ui = Activator.CreateInstance(GetType(MellaLix.LibraryMain).Assembly.GetType("MellaLix.MellaLix.HomeSystem.UiController"), record, main)
        Return CBool(ui.GetType().InvokeMember("DoesBinaryContentExists", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.InvokeMethod, Nothing, ui, {record}))
    End Function

    Private Shared Function PublisherDataSource(ByVal main As MellaLix.LibraryMain) As DirectLibraryDataSource
        Dim source = CType(main.GetService(GetType(DirectLibraryDataSource)), DirectLibraryDataSource)
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "binremoval_" & Guid.NewGuid().ToString("N"))).FullName
        source.BinaryDirPath = dir
        source.DatabaseFilePath = Path.Combine(dir, "CVDB.mdb") ' no such file: the database write stops before Jet
        Return source
    End Function

    <Fact>
    Public Sub BinaryRemoval_RemovesTheChaptersOfSynchronisedRecordsAndMarksThem()
        Dim main = PublisherWindow()
        Dim source = PublisherDataSource(main)
        Dim synced = AddVideo(source, 9101, ClkPackage.HomeStatuses.Synchronized)
        Dim notSynced = AddVideo(source, 9102, 0)
        MellaLix.LibraryMain.AllowBinaryDataRemoval = True
        Try
            Assert.False(BinaryContentExists(main, 9101))
            Assert.True(BinaryContentExists(main, 9102))
            Dim deleter = CType(main.GetService(GetType(ILibraryContentDeleter)), ILibraryContentDeleter)
            For waited As Integer = 0 To 100
                If deleter.GetState() Is Nothing AndAlso deleter.IsBinaryDeleted(9101) Then Exit For
                Threading.Thread.Sleep(50)
            Next
            Assert.False(File.Exists(synced))
            Assert.Equal(ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters, CType(source.RawData.CV_Videos.FindByID(9101).HomeStatus, ClkPackage.HomeStatuses) And ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters)
            Assert.False(BinaryContentExists(main, 9101))
            Assert.True(File.Exists(notSynced))
        Finally
            MellaLix.LibraryMain.AllowBinaryDataRemoval = False
        End Try
    End Sub

    <Fact>
    Public Sub BinaryRemoval_DisabledLibraryKeepsSynchronisedChapters()
        Dim main = PublisherWindow()
        Dim synced = AddVideo(PublisherDataSource(main), 9103, ClkPackage.HomeStatuses.Synchronized)
        Assert.True(BinaryContentExists(main, 9103))
        Threading.Thread.Sleep(200)
        Assert.True(File.Exists(synced))
    End Sub

    <Fact>
    Public Sub SsoPanel_ShowsTheLoginUrlTheLibraryServerKnows()
        ' The panel asks the client services the publisher registered, which ask a library server (command 38) started as BrireRen starts it.
        PublisherWindow()
        Dim testStep = Function(name As String, args As Object()) GetType(BrireRenTests).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
        Dim server = CType(testStep("StartServer", Nothing), BrireRen.SyncServerState)
        Dim names = {CvRegConstants.LIBRARY_REMOTE_SERVER_IP, "SsoLoginUrl"}
        Dim key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(CvRegConstants.LIBRARY_KEY_NAME)
        Dim saved = names.Select(Function(n) key.GetValue(n)).ToArray()
        Dim panelText = Function(control As String)
                            Using form As New Form()
                                Dim panel = CType(Activator.CreateInstance(GetType(MellaLix.LibraryMain).Assembly.GetType("MellaLix.SsoSettingPanel"), True), Control)
                                form.Controls.Add(panel)
                                form.Show() ' its Load asks for the URL
                                Return CType(panel.GetType().GetField(control, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(panel), Control).Text
                            End Using
                        End Function
        Try
            key.SetValue(names(0), server.Address.ToString())
            key.SetValue(names(1), "https://sso.school.example/login")
            Assert.Equal("https://sso.school.example/login", panelText("_txtLoginUrl"))
            key.DeleteValue(names(1))
            Assert.StartsWith("SSO login URL is not setup.", panelText("_lblMessage"))
        Finally
            For i = 0 To names.Length - 1
                If saved(i) Is Nothing Then key.DeleteValue(names(i), False) Else key.SetValue(names(i), saved(i))
            Next
            testStep("StopServer", {server})
        End Try
    End Sub

End Class
