Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit
Imports SelvoRa

Public Class SelvoRaTests

    Private Shared Function NewTempDir() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "SelvoRaTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        GetType(CVBackup).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    Private Shared Function Invoke(ByVal target As Object, ByVal name As String) As Object
        Return GetType(CVBackup).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, Nothing)
    End Function

    ''' <summary>
    ''' A backup whose live database and target folder are the given paths (no registry here).
    ''' </summary>
    Private Shared Function NewBackup(ByVal databaseFile As String, ByVal cacheDir As String, ByVal targetDir As String) As CVBackup
        Dim backup As New CVBackup()
        SetField(backup, "databasePath", databaseFile)
        SetField(backup, "_localCachePath", cacheDir)
        SetField(backup, "config", New CvBackupConfiguration With {.TargetDirPath = targetDir})
        Return backup
    End Function

    <Fact>
    Public Sub ScheduleIsSavedToBackupConfigAndReadBack()
        Dim configFile = CvBackupConfiguration.GetConfigurationFilePath()
        Dim previous As String = If(File.Exists(configFile), File.ReadAllText(configFile), Nothing)
        Try
            Dim saved As New CvBackupConfiguration With {.TargetDirPath = "/backup/elvaria", .IsScheduled = True,
                                                         .ScheduleFrequency = "Weekly", .ScheduleTimeString = "3 PM"}
            saved.SaveConfiguration()

            Dim loaded As New CvBackupConfiguration()
            loaded.LoadConfiguration()
            Assert.Equal("/backup/elvaria", loaded.TargetDirPath)
            Assert.True(loaded.IsScheduled)
            Assert.Equal("Weekly", loaded.ScheduleFrequency)
            Assert.Equal("3 PM", loaded.ScheduleTimeString)
            Assert.Equal(15, loaded.ScheduleTime.Hour)
        Finally
            If previous Is Nothing Then File.Delete(configFile) Else File.WriteAllText(configFile, previous)
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseCopyKeepsTheTenNewestOldCopies()
        Dim root = NewTempDir()
        Try
            Dim source = Path.Combine(root, "CVDB.mdb")
            Dim target = Path.Combine(root, "target")
            Directory.CreateDirectory(target)
            Dim backup = NewBackup(source, root, target)
            For run = 1 To 12
                File.WriteAllText(source, "v" & run)
                Assert.True(CBool(Invoke(backup, "CopyDatabase")))
                Thread.Sleep(20)
            Next
            ' The same names the backup writes: <target>\CVDB.mdb and <target>\CVDB0..9.mdb.
            Assert.Equal("v12", File.ReadAllText(target & "\CVDB.mdb"))
            Dim oldCopies = Enumerable.Range(0, 10).Select(Function(i) File.ReadAllText(target & "\CVDB" & i & ".mdb")).OrderBy(Function(v) CInt(v.Substring(1)))
            Assert.Equal(Enumerable.Range(2, 10).Select(Function(i) "v" & i), oldCopies)
            Assert.False(File.Exists(target & "\CVDB10.mdb"))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub LocalCacheListHoldsOnlyNewAndResizedFiles()
        Dim root = NewTempDir()
        Try
            Dim cache = Path.Combine(root, "cache")
            Dim target = Path.Combine(root, "target")
            Dim sourceDir = Path.Combine(cache, "Cache\Home\Media\")
            Dim targetDir = Path.Combine(target, "Cache\Home\Media\")
            Directory.CreateDirectory(sourceDir)
            Directory.CreateDirectory(targetDir)
            ' The list is read from the folder and each file is then checked as folder & name;
            ' both name the same file where "\" separates folders.
            For Each entry In {Tuple.Create("new.mp4", 3), Tuple.Create("same.mp4", 4), Tuple.Create("resized.mp4", 5)}
                File.WriteAllBytes(Path.Combine(sourceDir, entry.Item1), New Byte(entry.Item2 - 1) {})
                File.WriteAllBytes(sourceDir & entry.Item1, New Byte(entry.Item2 - 1) {})
            Next
            File.WriteAllBytes(targetDir & "same.mp4", New Byte(3) {})
            File.WriteAllBytes(targetDir & "resized.mp4", New Byte(1) {})

            Dim backup = NewBackup(Path.Combine(root, "CVDB.mdb"), cache, target)
            Invoke(backup, "PrepareCacheBackupList")

            Dim queued = CType(GetType(CVBackup).GetField("cacheHomeMediaFilesForBackup", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(backup), List(Of String))
            Assert.Equal({"new.mp4", "resized.mp4"}, queued.OrderBy(Function(n) n))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub BackupNowAfterACrashedBackupFindsNoOtherBackup()
        ' A backup thread that ends holding the backup mutex leaves it abandoned; a first check sees that.
        Dim crashed As New Thread(Sub() CType(GetType(CVBackup).GetMethod("GetGlobalMutex", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing), Mutex).WaitOne())
        crashed.Start()
        crashed.Join()
        CVBackup.IsBackupInOtherProcess()

        Dim inOtherProcess As Boolean = True
        Dim backupNow As New Thread(Sub() inOtherProcess = CVBackup.IsBackupInOtherProcess())
        backupNow.Start()
        backupNow.Join()
        Assert.False(inOtherProcess)
    End Sub

End Class
