Imports System.IO
Imports System.IO.Compression
Imports Xunit

Public Class LearningObjectTests

    Private Shared Function MakePackage(ByVal folder As String, ByVal ParamArray entries As String()) As String
        Dim zipPath As String = Path.Combine(folder, "package.zip")
        Using archive As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Create)
            For Each name As String In entries
                Using writer As New StreamWriter(archive.CreateEntry(name).Open())
                    writer.Write("content of " & name)
                End Using
            Next
        End Using
        Return zipPath
    End Function

    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "lo_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub UnzipWritesEveryEntryUnderTheTarget()
        Dim work As String = NewFolder()
        Dim zipPath As String = MakePackage(work, "index.html", "media/clip.txt")
        Dim target As String = Path.Combine(work, "out") & Path.DirectorySeparatorChar

        Assert.True(New LearningObject.LearningObject(zipPath).Unzip(target))

        Assert.Equal("content of index.html", File.ReadAllText(Path.Combine(target, "index.html")))
        Assert.Equal("content of media/clip.txt", File.ReadAllText(Path.Combine(target, "media", "clip.txt")))
    End Sub

    <Fact>
    Public Sub UnzipSkipsAnEntryThatEscapesTheTarget()
        Dim work As String = NewFolder()
        Dim zipPath As String = MakePackage(work, "../escaped.txt", "kept.txt")
        Dim target As String = Path.Combine(work, "out") & Path.DirectorySeparatorChar

        Assert.True(New LearningObject.LearningObject(zipPath).Unzip(target))

        Assert.False(File.Exists(Path.Combine(work, "escaped.txt")))
        Assert.True(File.Exists(Path.Combine(target, "kept.txt")))
    End Sub

End Class
