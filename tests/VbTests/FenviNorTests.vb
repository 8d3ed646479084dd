Imports System.IO
Imports FenviNor
Imports Xunit

Public Class FenviNorTests

    Private Shared Function NewDir() As String
        Dim dirPath As String = Path.Combine(Path.GetTempPath(), "FenviNorTests", Guid.NewGuid().ToString())
        Directory.CreateDirectory(dirPath)
        Return dirPath
    End Function

    ''' <summary>
    ''' A record of the library (ID 7, not licensed) whose chapter is stored encrypted, with a
    ''' resource beside it.
    ''' </summary>
    Private Shared Function NewRecord(dirPath As String, chapterData As Byte()) As ClkPackage
        Dim chapterPath As String = Path.Combine(dirPath, "1.mp4")
        File.WriteAllBytes(chapterPath, chapterData)
        Using crypto As New CvCrypto()
            crypto.EncryptFile(chapterPath)
        End Using
        Dim resourcePath As String = Path.Combine(dirPath, "notes.txt")
        File.WriteAllText(resourcePath, "river notes")
        Dim pkg As New ClkPackage() With {.Title = "Rivers", .Description = "About rivers", .Producer = "Studio",
                                          .ID = 7, .LocationReference = 1, .BinaryPath = dirPath}
        pkg.Chapters.Add(New ClkPackage.Chapter() With {.Title = "Intro", .Path = chapterPath, .Time = 12})
        pkg.Resources.Add(New ClkPackage.Resource() With {.Title = "Notes", .Path = resourcePath})
        Return pkg
    End Function

    Private Shared Function Pattern(length As Integer) As Byte()
        Return Enumerable.Range(0, length).Select(Function(i) CByte(i Mod 251)).ToArray()
    End Function

    <Fact>
    Public Sub PackageWrittenFromFilesIsReadBackWithItsMetadataAndFileBytes()
        Dim dirPath As String = NewDir()
        Dim data As Byte() = Pattern(150000)
        Dim clkPath As String = Path.Combine(dirPath, "out", "rivers.clk")
        NewRecord(dirPath, data).WriteClk(clkPath)

        Dim back As New ClkPackage()
        back.ReadClk(clkPath, Path.Combine(dirPath, "read"))
        Assert.Equal("Rivers", back.Title)
        Assert.Equal("About rivers", back.Description)
        Assert.Equal("Studio", back.Producer)
        Assert.Equal("Intro", Assert.Single(back.Chapters).Title)
        Assert.Equal(data, File.ReadAllBytes(back.Chapters(0).Path))
        Assert.Equal("Notes", Assert.Single(back.Resources).Title)
    End Sub

    <Fact>
    Public Sub AttachedFileIsExtractedFromThePackage()
        Dim dirPath As String = NewDir()
        Dim clkPath As String = Path.Combine(dirPath, "rivers.clk")
        NewRecord(dirPath, Pattern(1000)).WriteClk(clkPath)

        Dim back As New ClkPackage()
        back.ReadClk(clkPath, False)
        Assert.Equal("river notes", File.ReadAllText(back.Resources(0).Extract()))
    End Sub

    <Fact>
    Public Sub LicensedRecordIsNotExported()
        Dim dirPath As String = NewDir()
        Dim pkg As ClkPackage = NewRecord(dirPath, Pattern(1000))
        pkg.LocationReference = 7L * &H23B2L * 3
        Assert.Throws(Of FileLoadException)(Sub() pkg.WriteClk(Path.Combine(dirPath, "x.clk")))
    End Sub

    <Fact>
    Public Sub CryptoEncryptsTheHeadOfLargeFilesOnlyAndDecryptsItBack()
        Dim dirPath As String = NewDir()
        Dim data As Byte() = Pattern(CvCrypto.BLOCK_SIZE + 10)
        Dim bigPath As String = Path.Combine(dirPath, "big.bin")
        Dim smallPath As String = Path.Combine(dirPath, "small.bin")
        File.WriteAllBytes(bigPath, data)
        File.WriteAllBytes(smallPath, Pattern(100))
        Using crypto As New CvCrypto()
            crypto.EncryptFile(bigPath)
            crypto.EncryptFile(smallPath)
            Dim encrypted As Byte() = File.ReadAllBytes(bigPath)
            Assert.NotEqual(data.Take(CvCrypto.BLOCK_SIZE), encrypted.Take(CvCrypto.BLOCK_SIZE))
            Assert.Equal(data.Skip(CvCrypto.BLOCK_SIZE), encrypted.Skip(CvCrypto.BLOCK_SIZE))
            Assert.Equal(Pattern(100), File.ReadAllBytes(smallPath))
            Using reader As New CvReader.CvEncryptedFileReader(bigPath)
                Assert.Equal(data, reader.ReadBytes(reader.DataSize))
            End Using
            crypto.DecryptFile(bigPath)
            Assert.Equal("secret", crypto.DecryptFrom64BaseString(crypto.EncryptTo64BaseString("secret")))
        End Using
        Assert.Equal(data, File.ReadAllBytes(bigPath))
    End Sub

    <Fact>
    Public Sub Md5OfKnownStringAndFile()
        Dim filePath As String = Path.Combine(NewDir(), "abc.txt")
        File.WriteAllText(filePath, "abc")
        Using calc As New CvCalculator()
            Assert.Equal("900150983CD24FB0D6963F7D28E17F72", calc.Md5CalcStr("abc"))
            Assert.Equal("900150983CD24FB0D6963F7D28E17F72", calc.MD5CalcFile(filePath))
        End Using
    End Sub

    <Fact>
    Public Sub LoggedMessageLandsInTheLogFile()
        FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(New IOException("disk gone"), "copy failed", "{TEST-TRACE}")
        Dim logPath As String = FenviNor.Log.LoggerManager(Of CvLogger).Logger.LogFilePath
        FenviNor.Log.LoggerManager(Of CvLogger).CloseLogger()
        Dim text As String = File.ReadAllText(logPath)
        Assert.Contains("copy failed", text)
        Assert.Contains("Trace Code: {TEST-TRACE}", text)
        Assert.Contains("disk gone", text)
    End Sub

    <Fact>
    Public Sub TempCleanUpDeletesOnlyExpiredFiles()
        Dim dirPath As String = NewDir()
        Dim oldFile As String = Path.Combine(dirPath, "old.tmp")
        Dim newFile As String = Path.Combine(dirPath, "new.tmp")
        File.WriteAllText(oldFile, "old")
        File.WriteAllText(newFile, "new")
        File.SetLastAccessTime(oldFile, DateTime.Now.AddDays(-2))
        CvTempFileController.DeleteDirectory(dirPath, True, TimeSpan.FromDays(1))
        Assert.False(File.Exists(oldFile))
        Assert.True(File.Exists(newFile))
    End Sub

    <Fact>
    Public Sub ProxyCredentialIsStoredEncryptedAndReadBackWithItsDomain()
        Dim names As String() = {"ProxyUser", "ProxyPass"}
        Dim libraryKey As Func(Of Microsoft.Win32.RegistryKey) = Function() Microsoft.Win32.Registry.LocalMachine.CreateSubKey(CvRegConstants.LIBRARY_KEY_NAME)
        Dim saved As Object()
        Using key = libraryKey()
            saved = names.Select(Function(n) key.GetValue(n)).ToArray()
        End Using
        Try
            Using controller As New Security.CvCredentialController()
                controller.SetLibraryPlainCredential("OFFICE\kim", "s3cret")
                Using key = libraryKey()
                    Assert.NotEqual(Text.Encoding.ASCII.GetBytes("s3cret"), DirectCast(key.GetValue("ProxyPass"), Byte()))
                End Using
                Dim credential As Net.NetworkCredential = controller.GetLibraryPlainCredential()
                Assert.Equal("OFFICE", credential.Domain)
                Assert.Equal("kim", credential.UserName)
                Assert.Equal("s3cret", credential.Password)
            End Using
        Finally
            Using key = libraryKey()
                For i As Integer = 0 To names.Length - 1
                    If saved(i) Is Nothing Then key.DeleteValue(names(i), False) Else key.SetValue(names(i), saved(i))
                Next
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub ChapterThatCannotBeOpenedIsLeftOutOfThePackageAndTheNextKeepsItsEntry()
        Dim dirPath As String = NewDir()
        Dim data As Byte() = Pattern(1000)
        Dim pkg As ClkPackage = NewRecord(dirPath, data)
        Dim lockedPath As String = Path.Combine(dirPath, "2.mp4")
        File.WriteAllBytes(lockedPath, Pattern(10))
        pkg.Chapters.Insert(0, New ClkPackage.Chapter() With {.Title = "Locked", .Path = lockedPath})
        Dim clkPath As String = Path.Combine(dirPath, "rivers.clk")
        Using lock As New FileStream(lockedPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            pkg.WriteClk(clkPath)
        End Using

        Dim back As New ClkPackage()
        back.ReadClk(clkPath, Path.Combine(dirPath, "read"))
        Assert.Equal("Intro", Assert.Single(back.Chapters).Title)
        Assert.Equal(data, File.ReadAllBytes(back.Chapters(0).Path))
    End Sub

    <Fact>
    Public Sub ExportedPackageCarriesTheCachedCoverImage()
        Dim dirPath As String = NewDir()
        Dim pkg As ClkPackage = NewRecord(dirPath, Pattern(1000))
        Dim coverPath As String = Path.Combine(dirPath, "cover.png")
        Dim cachedPath As String = Path.Combine(dirPath, "CVCI_7.jpg")
        File.WriteAllText(coverPath, "cover")
        File.WriteAllText(cachedPath, "cached cover")
        pkg.CoverImage = New ClkPackage.AttachedFile() With {.Title = "cover", .Path = coverPath}
        pkg.CoverImage.CachedData = New ClkPackage.AttachedFile() With {.Path = cachedPath}
        Dim clkPath As String = Path.Combine(dirPath, "rivers.clk")
        pkg.WriteClk(clkPath)

        Dim back As New ClkPackage()
        back.ReadClk(clkPath, False)
        Assert.NotNull(back.CoverImage.CachedData)
        Assert.Equal("cached cover", File.ReadAllText(back.CoverImage.CachedData.Extract()))
    End Sub

    <Fact>
    Public Sub ImportedCoverAndImagesGoIntoTheLibraryFoldersWhenTheBinaryPathHasNoTrailingSeparator()
        Dim dirPath As String = NewDir()
        Dim libPath As String = Path.Combine(dirPath, "Lib")
        Dim coverPath As String = Path.Combine(dirPath, "cover.jpg")
        Dim imagePath As String = Path.Combine(dirPath, "photo.jpg")
        File.WriteAllText(coverPath, "cover")
        File.WriteAllBytes(imagePath, Pattern(100))
        Dim pkg As New ClkPackage() With {.Title = "Album", .ID = 7, .Package_Type = ClkPackage.ObjectType.ImageCollection}
        pkg.CoverImage = New ClkPackage.AttachedFile() With {.Path = coverPath}
        pkg.Images.Add(New ClkPackage.Image() With {.ID = 3, .Path = imagePath})

        pkg.MoveFilesToLibrary(Path.Combine(dirPath, "CVDB.mdb"), libPath, Nothing)
        Assert.Equal("cover", File.ReadAllText(Path.Combine(libPath, "CoverImages", "7.jpg")))
        Using reader As New CvReader.CvEncryptedFileReader(Path.Combine(libPath, "Images", "3.jpg"))
            Assert.Equal(Pattern(100), reader.ReadBytes(reader.DataSize))
        End Using
    End Sub

    <Fact>
    Public Sub ResumedDownloadFromServerIgnoringTheRangeSavesTheFileOnce()
        Dim data As Byte() = Pattern(5000)
        Dim filePath As String = Path.Combine(NewDir(), "movie.bin")
        File.WriteAllBytes(filePath, data.Take(1200).ToArray())
        Dim port As Integer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Using server As New Net.HttpListener()
            server.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
            server.Start()
            ' The server answers every request, the ranged one too, with the whole file and 200.
            Dim serving As New Threading.Thread(
                Sub()
                    Try
                        Do
                            Dim context As Net.HttpListenerContext = server.GetContext()
                            context.Response.ContentLength64 = data.Length
                            If context.Request.HttpMethod <> "HEAD" Then context.Response.OutputStream.Write(data, 0, data.Length)
                            context.Response.Close()
                        Loop
                    Catch ex As Exception
                    End Try
                End Sub) With {.IsBackground = True}
            serving.Start()
            Using loader As New Downloader()
                loader.StartDownload(String.Format("http://127.0.0.1:{0}/movie.bin", port), filePath)
                loader.WaitForDownloadFinish(30000)
            End Using
        End Using
        Assert.Equal(data, File.ReadAllBytes(filePath))
    End Sub

    <Fact>
    Public Sub LibraryServerRefusingTheConnectionGivesTheEmptyAnswer()
        ' Nothing listens on the loopback address at the protocol's port 9053.
        Assert.Equal("", New FenviNor.SyncSocket("127.0.0.1").StartConnection20())
    End Sub

    ''' <summary>A row of table with every column at its type's empty value.</summary>
    Private Shared Function EmptyRow(table As DataTable) As DataRow
        Dim row As DataRow = table.NewRow()
        For Each column As DataColumn In table.Columns
            row(column) = If(column.DataType Is GetType(String), CObj(""), Activator.CreateInstance(column.DataType))
        Next
        Return row
    End Function

    <Fact>
    Public Sub PodcastRecordReadTwiceKeepsEachEpisodeOnce()
        Using reader As New CvdbReaderFromDataSet() With {.BinaryDirPath = NewDir(), .LocalCacheDirPath = NewDir()}
            Dim library As ElvaRiaVideo = reader.RawData
            Dim record = CType(EmptyRow(library.CV_Videos), ElvaRiaVideo.CV_VideosRow)
            record.ID = 5
            record.VideoTitle = "River talks"
            record.ObjectTypeID = ClkPackage.ObjectType.PodcastEpisodes
            library.CV_Videos.Rows.Add(record)
            For id As Integer = 1 To 2
                Dim episode = CType(EmptyRow(library.CV_PodcastEpisodes), ElvaRiaVideo.CV_PodcastEpisodesRow)
                episode.ID = id
                episode.VideoID = 5
                episode.Title = "Episode " & id
                library.CV_PodcastEpisodes.Rows.Add(episode)
            Next

            Dim pkg As New ClkPackage()
            pkg.ReadLibraryRecord(5, reader)
            pkg.ReadLibraryRecord(5, reader)
            Assert.Equal({"Episode 1", "Episode 2"}, pkg.PodcastEpisodes.Select(Function(e) e.Title))
        End Using
    End Sub

    <Fact>
    Public Sub RecordInCategoryBelowAParentCycleIsRead()
        Using reader As New CvdbReaderFromDataSet() With {.BinaryDirPath = NewDir(), .LocalCacheDirPath = NewDir()}
            Dim library As ElvaRiaVideo = reader.RawData
            ' Category 3 sits under 5; 5 and 7 are each other's parent.
            For Each pair As Integer() In {New Integer() {3, 5}, New Integer() {5, 7}, New Integer() {7, 5}}
                Dim category = CType(EmptyRow(library.CV_Categories), ElvaRiaVideo.CV_CategoriesRow)
                category.ID = pair(0)
                category.ParentID = pair(1)
                library.CV_Categories.Rows.Add(category)
            Next
            Dim record = CType(EmptyRow(library.CV_Videos), ElvaRiaVideo.CV_VideosRow)
            record.ID = 9
            record.CategoryID = 3
            record.ObjectTypeID = ClkPackage.ObjectType.Video
            library.CV_Videos.Rows.Add(record)

            Dim pkg As New ClkPackage()
            pkg.ReadLibraryRecord(9, reader)
            Assert.Equal(3, pkg.Category.ID)
            Assert.Equal(5, pkg.Category.Parent.ID)
            Assert.Equal(7, pkg.Category.Parent.Parent.ID)
        End Using
    End Sub

End Class
