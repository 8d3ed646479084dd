Imports System.IO
Imports System.Reflection
Imports ElvaRia.Components.CommonFolder
Imports FenviNor
Imports MellaLix
Imports Xunit

Public Class MellaLixTests

    ''' <summary>Calls a member the program reaches from its own handlers (Friend/Private method, field or property).</summary>
    Private Shared Function Member(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().InvokeMember(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.InvokeMethod Or
                                             BindingFlags.GetField Or BindingFlags.GetProperty, Nothing, target, args)
    End Function

    ''' <summary>The main window; the program makes one per process (it registers its services under a fixed key).</summary>
    Private Shared ReadOnly MainWindow As New Lazy(Of LibraryMain)(Function() New LibraryMain())

    Private Shared Function NewDir() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "MellaLixTests", Guid.NewGuid().ToString("N"))).FullName
    End Function

    Private Shared Function Pattern() As Byte()
        Return Enumerable.Range(0, 200000).Select(Function(i) CByte(i Mod 251)).ToArray()
    End Function

    ''' <summary>A record ("Cells", one chapter stored encrypted) written to a package as Extract does (FenviNor's ClkPackage.WriteClk).</summary>
    Private Shared Function ExportPackage(ByVal dir As String) As String
        Dim chapterPath As String = Path.Combine(dir, "3.mp4")
        File.WriteAllBytes(chapterPath, Pattern())
        Using crypto As New CvCrypto()
            crypto.EncryptFile(chapterPath)
        End Using
        Dim record As New ClkPackage() With {.Title = "Cells", .ID = 3, .LocationReference = 1, .BinaryPath = dir}
        record.Chapters.Add(New ClkPackage.Chapter() With {.Title = "Intro", .Path = chapterPath, .Time = 12})
        record.WriteClk(Path.Combine(dir, "cells.clk"))
        Return Path.Combine(dir, "cells.clk")
    End Function

    Private Shared Function NewImporter() As Object
        Return Activator.CreateInstance(GetType(LibraryMain).Assembly.GetType("MellaLix.CVPackageImporterAsync"), New Object() {Nothing})
    End Function

    Private Class Displayer
        Public Property Progress As Double
        Public Property Message As String
    End Class

    <Fact>
    Public Sub PackageExport_IsReadBackByTheImport()
        Dim dir As String = NewDir()
        Try
            Dim clkPath As String = ExportPackage(dir)
            Assert.True(CBool(Member(NewImporter(), "ValidateElvaRiaPackage", clkPath)))

            ' The importer's reads: the record XML into a DataSet, then each chapter row's file.
            Dim package As New CVPackageFile(Nothing)
            package.LoadFile(clkPath)
            Dim record As New DataSet()
            record.ReadXml(New StreamReader(package.GetXMLFile()))
            Assert.Equal("Cells", record.Tables("VideoDetails").Rows(0)("VideoTitle"))
            Dim chapter As DataRow = record.Tables("VideoChapters").Rows(0)
            Assert.Equal("Intro", chapter("ChapterTitle"))

            Dim displayer As New Displayer()
            package.CopyWithDisplayer(CStr(chapter("ChapterFile")), Path.Combine(dir, "out.mp4"), displayer, "Chapter 1")
            Assert.Equal(Pattern(), File.ReadAllBytes(Path.Combine(dir, "out.mp4")))
            Assert.Equal("Saving Chapter 1... 100%", displayer.Message)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PackageImport_RefusesNonPackageAndReportsMissingFile()
        Dim dir As String = NewDir()
        Try
            File.WriteAllText(Path.Combine(dir, "notes.clk"), "not a package")
            Assert.False(CBool(Member(NewImporter(), "ValidateElvaRiaPackage", Path.Combine(dir, "notes.clk"))))

            Dim package As New CVPackageFile(Nothing)
            package.LoadFile(ExportPackage(dir))
            Assert.Null(package.FindFile("4.mp4"))
            Assert.Throws(Of FileNotFoundException)(Sub() package.CopyWithDisplayer("4.mp4", Path.Combine(dir, "4.mp4"), Nothing, Nothing))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Theory>
    <InlineData("not a package")>
    <InlineData("<ElvaRiaVideo><Note>Cells</Note></ElvaRiaVideo>x|0|metadata.xml|47|")> ' record XML without VideoDetails
    Public Sub PackageImport_PackageThatFailsToLoadOrToRecordIsAbortedWithoutARecord(ByVal package As String)
        ' The library database file is missing here, so the importer reaches the package without a connection.
        Dim dir As String = NewDir()
        Dim main As LibraryMain = MainWindow.Value
        Dim uiInvoker = GetType(LibraryMain).Assembly.GetType("MellaLix.UiInvokeExtension").GetProperty("BaseForm", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
        Dim previousDatabasePath As String = LibraryMain.LibraryDatabasePath
        Dim importer As Object = NewImporter()
        Dim outcomes As New List(Of String)
        Dim completed As EventHandler = Sub(sender, e) outcomes.Add("completed")
        Dim aborted As EventHandler = Sub(sender, e) outcomes.Add("aborted")
        For Each handler In {New With {.Name = "ImportCompleted", .Target = completed}, New With {.Name = "ImportAborted", .Target = aborted}}
            Dim importEvent = importer.GetType().GetEvent(handler.Name)
            importEvent.AddEventHandler(importer, [Delegate].CreateDelegate(importEvent.EventHandlerType, handler.Target.Target, handler.Target.Method))
        Next
        Try
            File.WriteAllText(Path.Combine(dir, "notes.clk"), package)
            LibraryMain.LibraryDatabasePath = Path.Combine(dir, "CVDB.mdb")
            Dim windowHandle As IntPtr = main.Handle
            uiInvoker.SetValue(Nothing, main)
            importer.GetType().GetProperty("FileName").SetValue(importer, Path.Combine(dir, "notes.clk"))
            importer.GetType().GetProperty("SelectedNode").SetValue(importer, New TreeNode("Science") With {.Tag = 1})
            Dim told = CyveTixTests.AnsweringDialogs(Sub()
                                                         Member(importer, "CopyElvaRiaFilesAsync")
                                                         For attempt As Integer = 1 To 300
                                                             If outcomes.Count > 0 Then Exit For
                                                             Application.DoEvents()
                                                             Threading.Thread.Sleep(50)
                                                         Next
                                                     End Sub)
            Assert.Contains("Cannot copy video information to database.", String.Join(" ", told))
            Assert.Equal({"aborted"}, outcomes)
        Finally
            uiInvoker.SetValue(Nothing, Nothing)
            LibraryMain.LibraryDatabasePath = previousDatabasePath
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Theory>
    <InlineData("-servicename:ElvaRiaTest", 1)>
    <InlineData("-createShare:ElvaRiaTest", 0)>
    Public Sub CommandLine_SwitchWithoutItsValueReturnsItsCodeAndOpensNoWindow(ByVal switch As String, ByVal exitCode As Integer)
        ' -servicename without -servicecredential fails; -createShare without -sharePath creates nothing.
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" {1}", GetType(Driver).Assembly.Location, switch)) With {.UseShellExecute = False, .CreateNoWindow = True}
        Using process As Process = Process.Start(info)
            Assert.True(process.WaitForExit(60000))
            Assert.Equal(exitCode, process.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub WorkingFolder_PackagesShowInTreeAndSearchFindsAndSelectsThem()
        Dim dir As String = NewDir()
        Dim workspace As String = Directory.CreateDirectory(Path.Combine(dir, "Shared", "Workspace")).FullName
        Dim titles = {"Big Cat Safari", "Dogs", "Big dog"}
        Dim descriptions = {"", "a big cat show", "one cat"}
        ' Saved as the 24-7 Manager and the DVR save theirs: the catalogue "<name>.xml" beside the folder "<name>" of its files.
        For i As Integer = 0 To 2
            Dim item As New CLK With {.Title = titles(i), .Description = descriptions(i)}
            Directory.CreateDirectory(Path.Combine(workspace, CStr(i)))
            item.Save().Save(Path.Combine(workspace, i & ".xml"))
        Next
        File.WriteAllText(Path.Combine(workspace, "Shared.xml"), "<Shared/>") ' no folder beside it: no package
        WithSharedFoldersWatched(dir, Sub(main)
            Using search As New SearchForm(main, main)
                ' A package saved into the folder later arrives through the watcher.
                Directory.CreateDirectory(Path.Combine(workspace, "owls"))
                Call New CLK With {.Title = "Owls"}.Save().Save(Path.Combine(workspace, "owls.xml"))
                Dim workspaceTitles = Function() main.GetWorkingItems().Single(Function(f) f.Key Is WorkspaceFolder.Instance).Value.Select(Function(c) c.Title).ToArray()
                For attempt As Integer = 1 To 100
                    If workspaceTitles().Length = 4 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.Equal({"Big Cat Safari", "Big dog", "Dogs", "Owls"}, workspaceTitles())

                search.Show()
                Member(search, "LoadWorkingItems")
                Member(search, "RetrieveWorkingItems", "Big Cat", New List(Of SearchSQLConverter.CvSearchCriteria) From {SearchSQLConverter.CvSearchCriteria.Title, SearchSQLConverter.CvSearchCriteria.Description})
                Dim results = CType(Member(search, "searchListView"), ListView)
                Assert.Equal({"Big Cat Safari|Workspace", "Dogs|Workspace"}, results.Items.Cast(Of ListViewItem).Select(Function(r) r.SubItems(1).Text & "|" & r.SubItems(2).Text))

                results.Items(1).Selected = True
                Assert.Equal("Dogs", CType(Member(search, "videoTitleTextBox"), TextBox).Text)

                CType(Member(search, "btnClear"), Button).PerformClick()
                Assert.Empty(results.Items)
            End Using
        End Sub)
    End Sub

    ''' <summary>
    ''' Runs body with the main window on the data folder dir, its shared folders loaded and their watcher
    ''' (RemoteService.Added) joined as LibraryMain_Load does; then undoes it all and deletes dir.
    ''' </summary>
    Private Shared Sub WithSharedFoldersWatched(ByVal dir As String, ByVal body As Action(Of LibraryMain))
        LibraryMain.DataPath = dir
        Dim uiInvoker = GetType(LibraryMain).Assembly.GetType("MellaLix.UiInvokeExtension").GetProperty("BaseForm", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
        Dim main As LibraryMain = MainWindow.Value
        Dim added As EventHandler(Of CLKAddedEventArgs) = Sub(sender, e) Member(main, "RemoteServiceAdded", sender, e)
        Try
            Dim windowHandle As IntPtr = main.Handle ' created, as once the window shows
            uiInvoker.SetValue(Nothing, main)
            main.RefreshTreeView(New ElvaRia.Data.Local.DirectLibraryDataSource())
            RemoteService.Instance.SharedDirPath = Path.Combine(dir, "Shared")
            RemoteService.Instance.InitializeService()
            AddHandler RemoteService.Instance.Added, added
            body(main)
        Finally
            RemoveHandler RemoteService.Instance.Added, added
            RemoteService.Instance.UninitializeService()
            uiInvoker.SetValue(Nothing, Nothing)
            LibraryMain.DataPath = Nothing
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DvrTranscode_SavedPackageShowsOnceInTheDvrFolder()
        ' The DVR's last step saves the package into Shared\DVR and hands it to the library window (late bound AddCLK), while
        ' the library's watcher reports the same catalogue.
        Dim dir As String = NewDir()
        Dim part As String = Path.Combine(NewDir(), "part1.mp4")
        Using ffmpeg = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -f lavfi -i testsrc=size=160x120:rate=25 -t 2 -c:v libx264 """ & part & """") With {.UseShellExecute = False})
            ffmpeg.WaitForExit()
        End Using
        Directory.CreateDirectory(Path.Combine(dir, "Shared", "DVR"))
        WithSharedFoldersWatched(dir, Sub(main)
            Dim dvr As Object = New DigitalVideoRecorder.CDVRMultipleCaptureDevices(main, 0, dir, Path.Combine(dir, "CVDB.mdb"), True, "127.0.0.1")
            Dim show As New CalbeVex.XmlDVROptimise.QItem With {.Title = "Nature Watch", .BroadcastDate = "2026-12-14T19:00:00"}
            Member(dvr, "MoveToSharedFolder", {part}, {"Part one"}, Nothing, CalbeVex.TunerOptimiseItem.TranscodeMode.TranscodeVideo, show)
            Threading.Thread.Sleep(1500) ' the watcher's report
            Dim dvrItems = main.GetWorkingItems().Single(Function(f) f.Key Is DVRFolder.Instance).Value
            Assert.Equal({"Nature Watch"}, dvrItems.Select(Function(c) c.Title))
            Assert.Equal("Part one", CLK.LoadXml(dvrItems(0).BaseUrl).Chapters.Single().Title)
        End Sub)
    End Sub

    <Fact>
    Public Sub DvrComponentsCheck_EnablesThe247ManagerAndRecorderItemsTheLibraryKeyAsksFor()
        Dim key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\ElvaRia\ElvaRia Library")
        Dim main As LibraryMain = MainWindow.Value
        Try
            key.SetValue("AlwaysShow247MenuItem", 1)
            Member(main, "CheckDvrComponents")
            Assert.True(CType(Member(main, "Manager247MenuItem"), MenuItem).Enabled)
            Assert.False(CType(Member(main, "cdvrMenuItem"), MenuItem).Enabled)
        Finally
            key.DeleteValue("AlwaysShow247MenuItem", False)
            key.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SubtitleEditor_EnabledReadsWhatWasLastSet()
        Dim previous As Object = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ElvaRia\ElvaRia Subtitle", "Enabled", Nothing)
        Dim controllerType As Type = GetType(LibraryMain).Assembly.GetType("MellaLix.SubtitleManagerController")
        Dim enabled As PropertyInfo = controllerType.GetProperty("Enabled", BindingFlags.Instance Or BindingFlags.NonPublic)
        Try
            Dim controller As Object = Activator.CreateInstance(controllerType, True)
            For Each value As Boolean In {True, False}
                enabled.SetValue(controller, value)
                Assert.Equal(value, CBool(enabled.GetValue(controller)))
            Next
        Finally
            Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Subtitle")
                If previous Is Nothing Then key.DeleteValue("Enabled", False) Else key.SetValue("Enabled", previous)
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub SearchPhrase_SplitsIntoLowercaseWordsAndQuotedPhrasesOnce()
        Using search As New SearchForm(Nothing, Nothing)
            Assert.Equal({"big cat", "dog", "red"}, CType(Member(search, "GetSearchKeywordList", "Red ""Big Cat"" dog red"), List(Of String)))
        End Using
    End Sub

    <Fact>
    Public Sub SearchCriteria_BecomeLikeGroupsJoinedToTheChosenTable()
        Dim converter As New SearchSQLConverter
        Dim fields As New ArrayList From {SearchSQLConverter.CvSearchCriteria.ChapterTitle, SearchSQLConverter.CvSearchCriteria.Title}
        Assert.Equal("SELECT DISTINCT(CV_Videos.ID) as ABC, CV_Videos.*, CV_Categories.CategoryTitle FROM CV_Videos, CV_AudioChapters, CV_Categories " &
                     "WHERE CV_Videos.ID = CV_AudioChapters.AudioID AND CV_Videos.CategoryID = CV_Categories.ID " &
                     "AND ((CV_AudioChapters.ChapterTitle LIKE '%owl%' AND CV_AudioChapters.ChapterTitle LIKE '%s%' )  OR (CV_Videos.VideoTitle LIKE '%owl%' AND CV_Videos.VideoTitle LIKE '%s%' ))",
                     converter.GenerateSqlStatement("owl's", fields, SearchSQLConverter.CvTables.AudioChapters))
        ' A field the table does not hold gives no statement.
        Assert.Equal("", converter.GenerateSqlStatement("owl", New ArrayList From {SearchSQLConverter.CvSearchCriteria.ResourceTitle}, SearchSQLConverter.CvTables.Videos))
    End Sub

    <Fact>
    Public Sub RemoteManager_GetsTheLibraryPathsFromTheLibraryServer()
        ' BrireRen runs as the service with its own registry and answers on NIC #0, port 9053 (fixed on both sides).
        Dim dir As String = NewDir()
        Dim keyDir As String = Directory.CreateDirectory(Path.Combine(dir, "LocalMachine", "software", "elvaria", "elvaria library")).FullName
        File.WriteAllText(Path.Combine(keyDir, "values.xml"), "<values><value name=""allowRemoteAdmin"" type=""string"">1</value>" &
            "<value name=""remoteDataPath"" type=""string"">\\library\ElvaRiaData$</value><value name=""remoteDatabasePath"" type=""string"">\\library\ElvaRia$\CVDB.mdb</value></values>")
        Dim lockFile As String = Path.Combine(dir, "BrireRen.lock")
        Dim start As New ProcessStartInfo("mono-service", String.Format("-d:""{0}"" -l:""{1}"" BrireRen.exe", Path.GetDirectoryName(GetType(BrireRen.SyncServer).Assembly.Location), lockFile)) With {.UseShellExecute = False}
        start.EnvironmentVariables("MONO_REGISTRY_PATH") = dir
        LibraryMain.serverIP = BrireRen.SyncServer.GetInterNetworkAddressList()(0).ToString()
        Using service As Process = Process.Start(start)
            Try
                Dim socket As New MellaLix.SyncSocket()
                Dim dataPath As String = ""
                For attempt As Integer = 1 To 80
                    dataPath = socket.StartConnection19()
                    If dataPath <> "" Then Exit For
                    Threading.Thread.Sleep(250)
                Next
                Assert.Equal("\\library\ElvaRiaData$", dataPath)
                Assert.Equal("\\library\ElvaRia$\CVDB.mdb", socket.StartConnection18())
                ' The local cache flag (on when the server's registry has none) reads as 1.
                Assert.Equal(1, socket.StartConnection42())
            Finally
                If File.Exists(lockFile) Then Process.GetProcessById(CInt(File.ReadAllText(lockFile).Trim())).Kill()
                If Not service.HasExited Then service.Kill()
                LibraryMain.serverIP = Nothing
                Threading.Thread.Sleep(500)
                Directory.Delete(dir, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ChapterFilesForWorkingItem_MixedOrOtherTypeThanItsChaptersAreRefused()
        Dim main As LibraryMain = MainWindow.Value
        Dim item As New CLK With {.BaseUrl = Path.Combine(Path.GetTempPath(), "item.clk")}
        item.Chapters.Add(New CLKChapter With {.Path = "1.avi"})
        Dim validate = Function(files As String) CType(Member(main, "ValidateVideoChapterCLK", files.Split(","c).ToList(), item, Nothing), VideoStatusCode)

        Assert.Equal(VideoStatusCode.NotMatchedWithExistingNonMP4Chapters, validate("2.mp4"))
        Assert.Equal(VideoStatusCode.MixedFileTypeForImportingFiles, validate("2.AVI,3.mp4"))
        item.Chapters.Add(New CLKChapter With {.Path = "2.mp4"})
        Assert.Equal(VideoStatusCode.MixedFileTypeForExistingChapters, validate("3.avi"))
    End Sub

    <Fact>
    Public Sub Licence_KeyFailingItsChecksumIsRefused()
        Dim check As New LicenseKeyCheck()
        Assert.False(check.isValid("12345678901234560000", "Hill School"))
        Assert.False(check.validateLicenseKeyandSchoolName("12345678901234560000", "Hill School"))
    End Sub

    <Fact>
    Public Sub SyncManager_ShowsTheRecordTheHomeServiceAcceptedAsSynchronisedAndTheRefusedOneNot()
        Dim main As LibraryMain = MainWindow.Value
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim server As New ElvaRia.HomeServer.HomeServer(String.Format("http://127.0.0.1:{0}/ElvaRiaHome/", CType(probe.LocalEndpoint, Net.IPEndPoint).Port), NewDir())
        probe.Stop()
        server.AddAccount("adm1042", "secret")
        server.Start()
        CType(main.GetService(GetType(ElvaRia.Upload.Components.Net.CvHomeAdmin)), ElvaRia.Upload.Components.Net.CvHomeAdmin).Url = server.Prefix & "HomeService.asmx"
        Dim user = CType(main.GetService(GetType(ElvaRia.Upload.Components.CvHomeUser)), ElvaRia.Upload.Components.CvHomeUser)
        user.UserName = "adm1042"
        Dim videos = CType(main.GetService(GetType(ElvaRia.Data.Local.DirectLibraryDataSource)), ElvaRia.Data.Local.DirectLibraryDataSource).RawData.CV_Videos
        Dim rows As New List(Of ElvaRiaVideo.CV_VideosRow)
        For Each title In {"Accepted " & Guid.NewGuid().ToString("N"), "Refused " & Guid.NewGuid().ToString("N")}
            Dim row = videos.NewCV_VideosRow()
            For Each column As DataColumn In videos.Columns
                If column.DataType Is GetType(String) Then row(column) = String.Empty Else If column.DataType.IsValueType Then row(column) = Activator.CreateInstance(column.DataType)
            Next
            row.ID = 350000 + rows.Count : row.VideoTitle = title : row.ObjectTypeID = ClkPackage.ObjectType.Video
            videos.AddCV_VideosRow(row)
            rows.Add(row)
        Next
        Member(main, "homeMenuItem_Click", main, EventArgs.Empty)
        Dim form = main.OwnedForms.OfType(Of ElvaRia.Upload.Manager.SyncManagerForm)().Single()
        Try
            Dim list = CType(Member(form, "recordListView"), ListView)
            For Each password In {"secret", "changed"}
                user.Password = password
                list.Items.Cast(Of ListViewItem)().ToList().ForEach(Sub(item) item.Selected = CInt(item.Tag) = rows(If(password = "secret", 0, 1)).ID)
                Member(form, "SyncButton_Click", form, EventArgs.Empty)
            Next

            Dim states = list.Items.Cast(Of ListViewItem)().ToDictionary(Function(item) CInt(item.Tag), Function(item) item.SubItems(2).Text)
            Assert.Equal("Synchronised", states(rows(0).ID))
            Assert.Equal("Not synchronised", states(rows(1).ID))
        Finally
            form.Close()
            rows.ForEach(AddressOf videos.RemoveCV_VideosRow)
            server.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub VideoLicence_RecordWithoutLocationMarkNeedsItsKey()
        Dim main As LibraryMain = MainWindow.Value
        Assert.True(CBool(Member(main, "ValidateVideo", 8379L * 5, "", "", 5)))
        Assert.False(CBool(Member(main, "ValidateVideo", 12345L, "60", "", 3)))
        Assert.False(CBool(Member(main, "ValidateVideo", 12345L, "1", "12345678901234567890", 3)))
    End Sub

    <Fact>
    Public Sub WorkingItemAudio_ChapterPlaysItsOwnFileWhereAnotherItemHasOneOfTheSameName()
        ' Two audio working items, each with its chapter file (stored encrypted) of the same name, played in turn.
        Dim main As LibraryMain = MainWindow.Value
        Dim tree = CType(Member(main, "libraryTreeView"), TreeView)
        Dim chapters = CType(Member(main, "audioChaptersListView"), ListView)
        Dim listHandle As IntPtr = chapters.Handle ' created, as once the window shows
        Dim player As Object = Member(main, "audioPlayer")
        Dim fileName As String = Guid.NewGuid().ToString("N") & ".mp3"
        Dim played As New List(Of String)
        Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ElvaRia"))
        Try
            For i As Integer = 0 To 1
                Dim dir As String = NewDir()
                Dim content() As Byte = Pattern().Select(Function(b) CByte(b Xor i)).ToArray()
                File.WriteAllBytes(Path.Combine(dir, fileName), content)
                Call New Global.MellaLix.Encryption().EncryptFile(Path.Combine(dir, fileName))
                Dim item As New CLK With {.Title = "Talk " & i, .BaseUrl = Path.Combine(dir, "talk.xml"), .ObjectTypeValue = CLK.ObjectTypeID.Audio}
                item.Chapters.Add(New CLKChapter With {.Title = "Part one", .Path = fileName})
                Dim node As TreeNode = tree.Nodes.Add(item.Title)
                node.Tag = item
                Try
                    tree.SelectedNode = node
                    Member(main, "RefreshCLKChapters", item) ' as the selection fills it once the window has loaded
                    chapters.Items(0).Selected = True
                    Member(main, "AudioPlayChapter", chapters, EventArgs.Empty)
                    played.Add(CStr(Member(player, "FileName")))
                    Assert.Equal(content, File.ReadAllBytes(played(i)))
                Finally
                    tree.Nodes.Remove(node)
                    Directory.Delete(dir, True)
                End Try
            Next
        Finally
            played.Distinct().ToList().ForEach(AddressOf File.Delete)
        End Try
    End Sub

    <Fact>
    Public Sub EditAudioWorkingItem_KeepsTheBroadcastDateAndExportFlagItsFormHides()
        ' The main window edits an audio working item with attribute set 3, which hides both fields.
        Dim item As New CLK With {.Title = "Birdsong", .ObjectTypeValue = ClkPackage.ObjectType.Audio, .Rating = 1, .BroadcastDate = New Date(2012, 4, 3), .IsExportable = 1}
        Using form = CType(Activator.CreateInstance(GetType(LibraryMain).Assembly.GetType("MellaLix.EditCLKVideoAdvancedForm"), New Object() {item, MainWindow.Value}), Form)
            Member(form, "SetEditFormAttributes", 3)
            form.Show()
            CType(Member(form, "txtRecordTitle"), TextBox).Text = "Birdsong at dawn"
            CType(Member(form, "btnSave"), Button).PerformClick()
            Dim saved = CType(Member(form, "Result"), CLK)
            Assert.Equal("Birdsong at dawn", saved.Title)
            Assert.Equal(New Date?(New Date(2012, 4, 3)), saved.BroadcastDate)
            Assert.Equal(1, saved.IsExportable)
        End Using
    End Sub

    <Fact>
    Public Sub MissingFiles_WithoutBackupConfigurationAFileOfTheSameNameInTheWorkingFolderIsNoBackup()
        Dim dataDir As String = NewDir(), workDir As String = NewDir()
        Dim previousDataPath As String = LibraryMain.DataPath, previousWorkDir As String = Environment.CurrentDirectory
        File.WriteAllText(Path.Combine(workDir, "7.mp4"), "not the chapter")
        Dim formType As Type = GetType(LibraryMain).Assembly.GetType("MellaLix.DataManagement.MissingFilesForm")
        Dim fileType As Object = [Enum].ToObject(GetType(LibraryMain).Assembly.GetType("MellaLix.DataManagement.DataSourceSelect+CVFileType"), 0)
        Try
            LibraryMain.DataPath = dataDir
            Environment.CurrentDirectory = workDir
            Using form = CType(Activator.CreateInstance(formType, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, New Object() {fileType, New ArrayList From {"7.mp4"}}, Nothing), Form)
                Member(form, "MissingFilesForm_Load", form, EventArgs.Empty)

                Assert.Equal("Missing", CType(Member(form, "missingFilesListView"), ListView).Items(0).SubItems(1).Text)
                Assert.False(CType(Member(form, "restoreButton"), Button).Enabled)
            End Using
        Finally
            Environment.CurrentDirectory = previousWorkDir
            LibraryMain.DataPath = previousDataPath
            Directory.Delete(dataDir, True)
            Directory.Delete(workDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DataManagementXml_DocumentOfTheControllerIsReadThroughTheCvPrefix()
        Dim controller As Object = Activator.CreateInstance(GetType(LibraryMain).Assembly.GetType("MellaLix.DataManagement.DataManagementController"), True)
        Dim args() As Object = {Nothing, Nothing, Nothing}
        Member(controller, "LoadXmlDocument", args)
        Dim xmlDoc = CType(args(0), Xml.XmlDocument)
        xmlDoc.LoadXml(CType(Member(controller, "CreateXmlDocument"), Xml.XmlDocument).OuterXml)
        Assert.NotNull(xmlDoc.SelectSingleNode("/" & CStr(args(2)) & ":MissingContent", CType(args(1), Xml.XmlNamespaceManager)))
    End Sub

    ''' <summary>A library tree on the main window: the root (Tag 0) holding folders 1..count, folder 1 holding video 42.</summary>
    Private Shared Function FillLibraryTree(ByVal main As LibraryMain, ByVal count As Integer) As TreeView
        Dim tree = CType(Member(main, "libraryTreeView"), TreeView)
        Dim windowHandle As IntPtr = main.Handle
        tree.Nodes.Clear()
        Dim root As New TreeNode("Video Library") With {.ImageIndex = 2, .SelectedImageIndex = 2, .Tag = 0}
        tree.Nodes.Add(root)
        For id As Integer = 1 To count
            root.Nodes.Add(New TreeNode("Folder " & id) With {.ImageIndex = 1, .SelectedImageIndex = 1, .Tag = id})
        Next
        root.Nodes(0).Nodes.Add(New TreeNode("Cells") With {.ImageIndex = 0, .SelectedImageIndex = 0, .Tag = 42})
        root.Expand()
        Return tree
    End Function

    <Fact>
    Public Sub TreeDragDrop_NodeDroppedBelowTheLastNodeStaysWhereItWas()
        Dim main As LibraryMain = MainWindow.Value
        Dim tree As TreeView = FillLibraryTree(main, 2)
        Dim folder As TreeNode = tree.Nodes(0).Nodes(1)
        Dim below As Point = tree.PointToScreen(New Point(5, tree.ClientSize.Height - 2))
        Member(main, "libraryTreeView_DragDrop", tree, New DragEventArgs(New DataObject(folder), 0, below.X, below.Y, DragDropEffects.Move, DragDropEffects.Move))
        Assert.Same(tree.Nodes(0), folder.Parent)
    End Sub

    <Fact>
    Public Sub MergeDownloads_IntoACategoryWhileTheTreeHoldsSharedFoldersAndPackagesImportsIntoIt()
        ' Category 1 shares its number with the 24-7 folder and the downloads hold a package; without a
        ' library database the import into category 1 ends in one of its error dialogs (which one
        ' depends on the library paths earlier cases leave).
        Dim main As LibraryMain = MainWindow.Value
        Dim tree As TreeView = FillLibraryTree(main, 2)
        Dim categories = CType(Member(main, "contentNodeList"), Dictionary(Of String, TreeNode))
        Dim previousDataPath As String = LibraryMain.DataPath
        Dim dir As String = NewDir()
        Dim sharedRoot As New TreeNode(RootFolder.Instance.Name) With {.Tag = RootFolder.Instance}
        Dim downloads As New TreeNode("Media Store Downloads") With {.Tag = MediaStoreSubFolder.Instance}
        sharedRoot.Nodes.Add(New TreeNode("24-7 Recordings") With {.Tag = _247Folder.Instance})
        sharedRoot.Nodes.Add(downloads)
        downloads.Nodes.Add(New TreeNode("Cells") With {.Tag = New CLK() With {.Title = "Cells"}})
        tree.Nodes(0).Nodes.Insert(0, sharedRoot)
        categories("Category_1") = tree.Nodes(0).Nodes(1)
        Dim told As New List(Of String)
        Try
            LibraryMain.DataPath = dir & Path.DirectorySeparatorChar
            tree.SelectedNode = downloads
            Using timer As New Timer With {.Interval = 200}
                AddHandler timer.Tick, Sub()
                                           For Each dialog In Application.OpenForms.Cast(Of Form).ToList()
                                               If TypeOf dialog Is SelectFolder Then CType(dialog, SelectFolder).folderID = 1 : dialog.Close()
                                               If TypeOf dialog Is ElvaRia.ErrorDialogs.ErrorDialogForm Then told.Add(String.Join(" ", dialog.Controls.Cast(Of Control).Select(Function(c) c.Text))) : dialog.Close()
                                           Next
                                       End Sub
                timer.Start()
                Member(main, "MergeCLKToolStripMenuItem_Click", main, EventArgs.Empty)
            End Using
            Assert.Single(told)
        Finally
            categories.Remove("Category_1")
            LibraryMain.DataPath = previousDataPath
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub LessonDrop_OntoAnExpandedFolderWritesTheMove()
        ' The library database file is missing here, so the move's write reports that it cannot reach it.
        Dim dir As String = NewDir()
        Dim previousDatabasePath As String = LibraryMain.LibraryDatabasePath
        Try
            LibraryMain.LibraryDatabasePath = Path.Combine(dir, "CVDB.mdb")
            Using lessons As New LessonMGT()
                Dim tree = CType(Member(lessons, "lessonsTreeView"), TreeView)
                Dim windowHandle As IntPtr = lessons.Handle
                Dim root As New TreeNode("ElvaRia Lessons") With {.ImageIndex = 0, .SelectedImageIndex = 0, .Tag = "0"}
                Dim folder As New TreeNode("Biology") With {.ImageIndex = 2, .SelectedImageIndex = 2, .Tag = "5"}
                Dim lesson As New TreeNode("Plants") With {.ImageIndex = 1, .SelectedImageIndex = 1, .Tag = "8"}
                folder.Nodes.Add(New TreeNode("Cells") With {.ImageIndex = 1, .SelectedImageIndex = 1, .Tag = "7"})
                root.Nodes.AddRange({folder, lesson})
                tree.Nodes.Add(root)
                root.Expand()
                folder.Expand()
                Assert.Equal(3, folder.ImageIndex)
                Dim onFolder As Point = tree.PointToScreen(New Point(folder.Bounds.X + 2, folder.Bounds.Y + 2))
                Dim told = CyveTixTests.AnsweringDialogs(Sub() Member(lessons, "lessonsTreeView_DragDrop", tree, New DragEventArgs(New DataObject(lesson), 0, onFolder.X, onFolder.Y, DragDropEffects.Move, DragDropEffects.Move)))
                Assert.Contains("could not locate the ElvaRia database", String.Join(" ", told))
            End Using
        Finally
            LibraryMain.LibraryDatabasePath = previousDatabasePath
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ExpandTreeViewObject_FindsTheRecordWhenTheTreeIsScrolledPastTheRoot()
        Dim main As LibraryMain = MainWindow.Value
        Dim tree As TreeView = FillLibraryTree(main, 200)
        tree.TopNode = tree.Nodes(0).Nodes(150)
        Member(main, "ExpandTreeViewObject", 42, 0)
        Assert.Equal(42, tree.SelectedNode.Tag)
    End Sub

    Private Class StatusLine
        Implements IProgressDisplayer
        Public Property Message As String Implements IProgressDisplayer.Message
        Public Property Progress As Integer Implements IProgressDisplayer.Progress
    End Class

    <Fact>
    Public Sub LocalCacheServerInfo_FailedQueryOfTheHomeServiceLeavesTheSettingsUnloaded()
        ' The services the options panel gives its manager; the home service at the default address is not reached.
        Dim services As New ComponentModel.Design.ServiceContainer()
        Dim status As New StatusLine()
        services.AddService(GetType(IProgressDisplayer), status)
        services.AddService(GetType(ElvaRia.Upload.Components.CvHomeUser), New ElvaRia.Upload.Components.CvHomeUser())
        services.AddService(GetType(CvNetEx), New CvNetEx())
        Dim managerType As Type = GetType(LibraryMain).Assembly.GetType("MellaLix.LocalCacheServerInfo.OnlineInfoManager")
        Using manager = CType(Activator.CreateInstance(managerType, services), ElvaRia.Upload.Components.Controller.ProcessControllerInThreadPool)
            managerType.GetProperty("CommandOption").SetValue(manager, [Enum].Parse(managerType.GetProperty("CommandOption").PropertyType, "Query"))
            manager.Start(True)
            Assert.Equal("Failed to load the local cache server settings from remote server.", status.Message)
            ' The panel's SaveChanges pushes the settings to the remote server only once they were loaded.
            Assert.False(CBool(managerType.GetProperty("LibraryInfoLoadFinish").GetValue(manager)))
        End Using
    End Sub

    <Fact>
    Public Sub WorkingItemVideo_ChaptersOfOneFileNameInTwoFoldersEachPlayTheirOwnFile()
        ' A working video item whose two chapters (stored encrypted) have one file name in two subfolders, readied in turn as the player does.
        Dim dir As String = NewDir()
        Dim item As New CLK With {.Title = "Lab", .BaseUrl = Path.Combine(dir, Guid.NewGuid().ToString("N") & ".xml"), .ObjectTypeValue = CLK.ObjectTypeID.Video}
        Try
            For i As Integer = 0 To 1
                Dim chapterPath As String = Path.Combine("part" & i, "clip.mp4")
                Directory.CreateDirectory(Path.Combine(dir, "part" & i))
                File.WriteAllBytes(Path.Combine(dir, chapterPath), Pattern().Select(Function(b) CByte(b Xor i)).ToArray())
                Using crypto As New CvCrypto()
                    crypto.EncryptFile(Path.Combine(dir, chapterPath))
                End Using
                item.Chapters.Add(New CLKChapter With {.Title = "Part " & i, .Path = chapterPath})
            Next
            Using provider As New ShareFolderVideoDataProvider(item)
                For i As Integer = 0 To 1
                    Member(provider.DataList(i), "PrepareFile")
                    Assert.Equal(Pattern().Select(Function(b) CByte(b Xor i)).ToArray(), File.ReadAllBytes(provider.DataList(i).DataPath))
                Next
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub SelectFolder_OkWithNoFolderChosenKeepsTheDialogOpen()
        Using dialog As New SelectFolder(MainWindow.Value)
            dialog.Show()
            CType(Member(dialog, "folderTreeView"), TreeView).SelectedNode = Nothing
            Dim told = CyveTixTests.AnsweringDialogs(Sub() CType(Member(dialog, "okButton"), Button).PerformClick())
            Assert.Contains("Please select a folder", String.Join(" ", told))
            Assert.Equal(DialogResult.None, dialog.DialogResult)
            Assert.Equal(0, dialog.folderID)
        End Using
    End Sub

    <Fact>
    Public Sub SearchWorkingItem_WithoutAudienceShowsNoAgeGroupOfTheItemShownBefore()
        Using search As New SearchForm(Nothing, Nothing)
            search.Show()
            Dim results = CType(Member(search, "searchListView"), ListView)
            results.Items.Add(" ", 0).Tag = New CLK With {.Title = "Owls", .Audience = 1}
            results.Items.Add(" ", 0).Tag = New CLK With {.Title = "Bats"}
            Dim ageGroup = CType(Member(search, "ageGroupTextBox"), TextBox)
            results.Items(0).Selected = True
            Assert.NotEqual("", ageGroup.Text)
            results.Items(0).Selected = False
            results.Items(1).Selected = True
            Assert.Equal("Bats", CType(Member(search, "videoTitleTextBox"), TextBox).Text)
            Assert.Equal("", ageGroup.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExchangeSettings_FirstSaveWritesTheFolderTheNextLoadReads()
        ' The settings file lies in the Exchange folder beside the program's working folder; there is none yet.
        Dim dir As String = NewDir()
        Dim workDir As String = Directory.CreateDirectory(Path.Combine(dir, "Publisher")).FullName
        Directory.CreateDirectory(Path.Combine(dir, "ElvaRia Exchange"))
        Dim previousWorkDir As String = Environment.CurrentDirectory
        Dim panelType As Type = GetType(LibraryMain).Assembly.GetType("MellaLix.Options.Exchange.ExchangeSettingPanel")
        Try
            Environment.CurrentDirectory = workDir
            Using panel = CType(Activator.CreateInstance(panelType, True), ElvaRia.Options.OptionPanelTemplate)
                CType(Member(panel, "txtSaveClkDirPath"), TextBox).Text = Path.Combine(dir, "Downloads")
                panel.SaveChanges()
            End Using
            Using panel = CType(Activator.CreateInstance(panelType, True), ElvaRia.Options.OptionPanelTemplate)
                panel.LoadParameters(New Dictionary(Of String, String))
                Assert.Equal(Path.Combine(dir, "Downloads"), CType(Member(panel, "txtSaveClkDirPath"), TextBox).Text)
            End Using
        Finally
            Environment.CurrentDirectory = previousWorkDir
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub SearchCriteria_LeavingNoWordAreSearchedAsBlankInput()
        Dim converter As New SearchSQLConverter
        Dim fields As New ArrayList From {SearchSQLConverter.CvSearchCriteria.Title}
        Dim blank As String = converter.GenerateSqlStatement("", fields, SearchSQLConverter.CvTables.Videos)
        Assert.Equal(blank, converter.GenerateSqlStatement("and", fields, SearchSQLConverter.CvTables.Videos))
        Assert.Equal(blank, converter.GenerateSqlStatement("!?", fields, SearchSQLConverter.CvTables.Videos))
        ' An empty quoted phrase adds no group beside the words.
        Assert.Equal(converter.GenerateSqlStatement("owl", fields, SearchSQLConverter.CvTables.Videos),
                     converter.GenerateSqlStatement("owl OR """"", fields, SearchSQLConverter.CvTables.Videos))
    End Sub

    <Fact>
    Public Sub EditVideoAdvanced_NewRecordWithoutDataSourceKeepsTheDetailsAfterItsSeries()
        ' The form's own provider has no library data source; the record is then written to the database file directly.
        Using form = CType(Activator.CreateInstance(GetType(LibraryMain).Assembly.GetType("MellaLix.EditVideoAdvancedForm"), New Object() {1, New ComponentModel.Design.ServiceContainer()}), Form)
            form.Show()
            CType(Member(form, "txtRecordTitle"), TextBox).Text = "Cells"
            CType(Member(form, "txtSeries"), TextBox).Text = "Biology"
            CType(Member(form, "txtDuration"), TextBox).Text = "12"
            CyveTixTests.AnsweringDialogs(Sub() CType(Member(form, "btnSave"), Button).PerformClick())
            Dim saved = CType(Member(form, "clkPkg"), ClkPackage)
            Assert.Equal("12", saved.Duration)
            Assert.Equal("Biology", saved.Series.Name)
        End Using
    End Sub

    <Fact>
    Public Sub AviSplit_ChapterIsAWholeRiffThatDecodesWithoutError()
        ' An AVI whose index starts with audio chunks and, its frames being large, takes under 0.5% of the
        ' file, split over its one chapter as the wizard does.
        Dim dir As String = NewDir()
        Dim avi As String = Path.Combine(dir, "clip.avi")
        Using ffmpeg = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -itsoffset 0.2 -f lavfi -i testsrc=size=640x480:rate=25 -f lavfi -i sine=sample_rate=8000 -t 1 -c:v mjpeg -q:v 1 -c:a pcm_u8 """ & avi & """") With {.UseShellExecute = False})
            ffmpeg.WaitForExit()
        End Using
        Try
            Using editor As New VideoEditFormForDrDivX()
                Assert.True(editor.LoadMovie(avi))
                Assert.Empty(CyveTixTests.AnsweringDialogs(Sub() editor.SplitVideo(avi, dir, False)))
                Dim chapter As String = Directory.GetFiles(dir, "clipChapter1-*.avi").Single()
                Dim data() As Byte = File.ReadAllBytes(chapter)
                Assert.Equal(data.Length - 8, BitConverter.ToInt32(data, 4))
                Using ffmpeg = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -i """ & chapter & """ -f null -") With {.UseShellExecute = False, .RedirectStandardError = True})
                    Assert.Equal("", ffmpeg.StandardError.ReadToEnd())
                End Using
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ProxySettings_AutoScriptWithoutPortIsSavedForTheLibraryServer()
        ' On the library server PC the settings also go to the proxy configuration file its services read.
        Dim configPath As String = ElvaRia.Upload.Components.Net.ProxyManager.ConfigurationFilePath
        Dim previous() As Byte = If(File.Exists(configPath), File.ReadAllBytes(configPath), Nothing)
        Try
            If previous IsNot Nothing Then File.Delete(configPath)
            Using panel As New ProxySettingPanel()
                CType(Member(panel, "chkRequireProxy"), CheckBox).Checked = True
                CType(Member(panel, "rdoAutoProxyConfigure"), RadioButton).Checked = True
                CType(Member(panel, "txtlAutoProxyConfigureFilePath"), TextBox).Text = "file:///etc/proxy.pac"
                CType(Member(panel, "txtManualProxyPort"), TextBox).Text = ""
                Member(panel, "SaveProxySettingsToXml")
            End Using
            Dim saved = ElvaRia.Upload.Components.Net.ProxyManager.LoadProxyConfiguration()
            Assert.True(saved.UseAutoConfiguredScript)
            Assert.Equal("file:///etc/proxy.pac", saved.AutomaticConfigurationScriptInfo.ScriptPath)
        Finally
            If previous IsNot Nothing Then File.WriteAllBytes(configPath, previous) Else File.Delete(configPath)
        End Try
    End Sub

    <Fact>
    Public Sub ProxySettings_UnreachableAutoScriptStopsTheSaveAfterItsOwnMessage()
        Using panel As New ProxySettingPanel()
            CType(Member(panel, "chkRequireProxy"), CheckBox).Checked = True
            CType(Member(panel, "rdoAutoProxyConfigure"), RadioButton).Checked = True
            CType(Member(panel, "txtlAutoProxyConfigureFilePath"), TextBox).Text = "http://127.0.0.1:9/proxy.pac"
            Dim thrown As Exception = Nothing
            Dim messages = CyveTixTests.AnsweringDialogs(Sub() thrown = Record.Exception(Sub() Member(panel, "ValidateProxySettings")))
            Assert.IsType(Of OperationCanceledException)(thrown?.InnerException)
            Assert.Contains("Auto proxy server is not accessible", Assert.Single(messages))
        End Using
    End Sub

    <Fact>
    Public Sub Options_CancelledProxySaveKeepsTheWindowOpenOnTheNetworkPage()
        Using form As New Options.ConfigurationOptionForm(False, "Network")
            Dim page = CType(Member(form, "pages"), List(Of KeyValuePair(Of String, ElvaRia.Options.OptionPanelTemplate)))(0).Value
            form.Show()
            CType(Member(page, "chkRequireProxy"), CheckBox).Checked = True
            CType(Member(page, "rdoAutoProxyConfigure"), RadioButton).Checked = True
            CType(Member(page, "txtlAutoProxyConfigureFilePath"), TextBox).Text = "http://127.0.0.1:9/proxy.pac"
            CyveTixTests.AnsweringDialogs(Sub() CType(Member(form, "btnOK"), Button).PerformClick())
            Assert.Equal(DialogResult.None, form.DialogResult)
            Assert.True(page.Loaded)
        End Using
    End Sub

End Class
