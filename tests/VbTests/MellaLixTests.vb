Imports System.IO
Imports System.Text
Imports Xunit

Public Class MellaLixTests

    ''' <summary>A package: the record XML, one chapter file, then the footer "&gt;type|position|name|length|...".</summary>
    Private Shared Function WritePackage(ByVal directoryPath As String) As String
        Dim path As String = IO.Path.Combine(directoryPath, "sample.clk")
        Dim xml As Byte() = Encoding.UTF8.GetBytes("<ElvaRiaVideo><VideoDetails><VideoTitle>Cells</VideoTitle></VideoDetails></ElvaRiaVideo>")
        Dim chapter As Byte() = Enumerable.Range(0, 200000).Select(Function(i) CByte(i Mod 251)).ToArray()
        Using stream As FileStream = File.Create(path)
            stream.Write(xml, 0, xml.Length)
            stream.Write(chapter, 0, chapter.Length)
            Dim footer As Byte() = Encoding.UTF8.GetBytes(String.Format(">x|0|record.xml|{0}|v|{0}|3.mp4|{1}.", xml.Length, chapter.Length))
            stream.Write(footer, 0, footer.Length)
        End Using
        Return path
    End Function

    Private Class Displayer
        Public Property Progress As Double
        Public Property Message As String
    End Class

    <Fact>
    Public Sub PackageImport_ReadsRecordXmlAndExtractsChapter()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Try
            Dim package As New MellaLix.CVPackageFile(Nothing)
            package.LoadFile(WritePackage(dir))

            Using reader As New StreamReader(package.GetXMLFile())
                Assert.Contains("<VideoTitle>Cells</VideoTitle>", reader.ReadToEnd())
            End Using
            Dim info = package.FindFile("3.MP4")
            Assert.Equal(200000L, info.Length)

            Dim target As String = Path.Combine(dir, "3.mp4")
            Dim displayer As New Displayer()
            package.CopyWithDisplayer("3.mp4", target, displayer, "Chapter 1")
            Assert.Equal(Enumerable.Range(0, 200000).Select(Function(i) CByte(i Mod 251)).ToArray(), File.ReadAllBytes(target))
            Assert.Equal(1.0, displayer.Progress)
            Assert.Equal("Saving Chapter 1... 100%", displayer.Message)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PackageImport_MissingFileIsReported()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Try
            Dim package As New MellaLix.CVPackageFile(Nothing)
            package.LoadFile(WritePackage(dir))
            Assert.Null(package.FindFile("4.mp4"))
            Assert.Throws(Of FileNotFoundException)(Sub() package.CopyWithDisplayer("4.mp4", Path.Combine(dir, "4.mp4"), Nothing, Nothing))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub CommandLine_ServiceCredentialSwitchWithoutFileFails()
        ' Driver.Main: -servicename without -servicecredential returns 1 before any window or single-instance check.
        Dim exe As String = GetType(MellaLix.Driver).Assembly.Location
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" -servicename:ElvaRiaTest", exe)) With {.UseShellExecute = False, .CreateNoWindow = True}
        Using process As Process = Process.Start(info)
            Assert.True(process.WaitForExit(60000))
            Assert.Equal(1, process.ExitCode)
        End Using
    End Sub

End Class
