Imports System.IO
Imports Microsoft.Win32
Imports Xunit
Imports FenviNor
Imports UsageReport

Public Class UsageReportTests

    ''' <summary>
    ''' A request log of two users: amy reads video 10 and fetches its chapters 101 and 102 and
    ''' searches once; bob fetches chapter 101 and reads audio 20 with its chapter 201. The last
    ''' lines are not requests the report can use.
    ''' </summary>
    Private Shared ReadOnly LogLines As String() = {
        "2|10|SCHOOL\amy@PC1|2026-03-15|10:00",
        "1|101.mp4|SCHOOL\amy@PC1|2026-03-15|10:05",
        "1|102.mp4|SCHOOL\amy@PC1|2026-03-16|3.15 PM",
        "1|101.mp4|SCHOOL\bob@PC2|2026-03-16|11:00",
        "22|20|SCHOOL\bob@PC2|2026-03-17|08:59",
        "25|201.mp3|SCHOOL\bob@PC2|2026-03-17|09:00",
        "11|0|maths|SCHOOL\amy@PC1|2026-03-18|12:00",
        "2|ten|SCHOOL\amy@PC1|2026-03-15|10:00",
        "99|10|SCHOOL\amy@PC1|2026-03-15|10:00",
        "not a request"}

    Private Shared Sub ParseLog(Optional ByVal lines As String() = Nothing)
        ' The server paths are read once from the registry; a database path is all they need here.
        ' (The key stays open: closing it here upsets other tests that hold it open meanwhile.)
        Dim dir = Path.Combine(Path.GetTempPath(), "UsageReportTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim key = Registry.LocalMachine.CreateSubKey(CvRegConstants.LIBRARY_KEY_NAME)
        Dim names = {CvRegConstants.LIBRARY_LOCAL_DATABASE_PATH, CvRegConstants.LIBRARY_REMOTE_DATABASE_FILE_PATH}
        Dim saved = names.Select(Function(n) key.GetValue(n)).ToArray()
        For Each name In names
            key.SetValue(name, Path.Combine(dir, "CVDB.mdb"))
        Next
        Try
            CvLibraryServerInfo.RequestLogFilePath = Path.Combine(dir, "RenvoVelRequests.txt")
        Finally
            For i = 0 To names.Length - 1
                If saved(i) Is Nothing Then key.DeleteValue(names(i), False) Else key.SetValue(names(i), saved(i))
            Next
        End Try
        File.WriteAllLines(CvLibraryServerInfo.RequestLogFilePath, If(lines, LogLines))
        CvRequestData.LastWriteTime = 0
        CvRequestData.Refresh()
    End Sub

    Private Shared Sub LoadLibrary()
        CvLibraryData.RecordList = New Dictionary(Of Integer, CvdbRecord) From {
            {10, New CvdbRecord With {.ID = 10, .Title = "Planets", .Package_Type = ClkPackage.ObjectType.Video}},
            {20, New CvdbRecord With {.ID = 20, .Title = "Songs", .Package_Type = ClkPackage.ObjectType.Audio}}}
        CvLibraryData.VideoChapterList = New Dictionary(Of Integer, ClkPackage.Chapter) From {
            {101, New ClkPackage.Chapter With {.ID = 101, .RecordID = 10, .Title = "Sun"}},
            {102, New ClkPackage.Chapter With {.ID = 102, .RecordID = 10, .Title = "Moon"}}}
        CvLibraryData.AudioChapterList = New Dictionary(Of Integer, ClkPackage.Audio) From {
            {201, New ClkPackage.Audio With {.ID = 201, .RecordID = 20, .Title = "Song 1"}}}
        CvLibraryData.DiscoveryLibrary = New CvLibraryData.DiscoveryContent(CvLibraryData.RecordList)
    End Sub

    Private Shared Sub SetCriteria(ByVal user As String, Optional ByVal dateFrom As Date = Nothing)
        CvRequestDataAccess.Criteria = New CvReportCriteria With {.UserName = user, .Domain = CvConstants.FILTER_ALL_DOMAINS,
                                                                  .DateFrom = dateFrom, .DateTo = New Date(2026, 12, 31)}
    End Sub

    <Fact>
    Public Sub RequestLogIsParsedIntoDetailBinaryAndSearchRequests()
        ParseLog()
        Assert.Equal({10, 20}, CvRequestData.DetailRequest.Select(Function(r) r.RecordID))
        Assert.Equal({101, 102, 101, 201}, CvRequestData.BinaryRequest.Select(Function(r) r.BinaryFile.ID))
        Dim search = Assert.Single(CvRequestData.SearchRequest)
        Assert.Equal("maths", search.KeyWords)
        Assert.Equal("SCHOOL", search.ClientDetails.Domain)
        Assert.Equal("amy", search.ClientDetails.User)
        Assert.Equal("PC1", search.ClientDetails.Machine)
        Assert.Equal(New Date(2026, 3, 18), search.RequestDate)
        ' A time the culture cannot read is read by hand, PM adding 12 hours.
        Assert.Equal(New TimeSpan(15, 15, 0), CvRequestData.BinaryRequest(1).RequestTime.TimeOfDay)
    End Sub

    <Fact>
    Public Sub ATimeOfTwelvePmReadByHandIsNoon()
        ParseLog({"1|102.mp4|SCHOOL\amy@PC1|2026-03-16|12.30 PM"})
        Assert.Equal(New TimeSpan(12, 30, 0), Assert.Single(CvRequestData.BinaryRequest).RequestTime.TimeOfDay)
    End Sub

    <Fact>
    Public Sub ByUserReportCountsOnlyThatUsersRequestsInTheDateRange()
        ParseLog()
        LoadLibrary()
        SetCriteria("amy")
        Assert.Single(CvRequestDataAccess.GetRecordRequestList(DetailRequests.Video))
        Assert.Equal(2, CvRequestDataAccess.GetBinaryRequest(BinaryRequests.VideoChapter).Count)
        Dim videos = Assert.Single(CvRequestDataAccess.GetRecordRequestInfoList(DetailRequests.Video))
        Assert.Equal("Planets", videos.Record.Title)
        Assert.Equal(2, videos.AccessCount)
        Assert.Equal(1, CvRequestDataAccess.GetSearchRequest(SearchRequests.Normal).Count)
        ' bob fetched a chapter of video 10 but never opened its details.
        SetCriteria("bob")
        Assert.Empty(CvRequestDataAccess.GetRecordRequestList(DetailRequests.Video))
        Assert.Single(CvRequestDataAccess.GetRecordRequestList(DetailRequests.Audio))
        Assert.Equal("Songs", CvRequestDataAccess.GetLastRecordBinaryRequestInfo().Record.Title)
        ' From 16 March on amy has one chapter download left.
        SetCriteria("amy", New Date(2026, 3, 16))
        Assert.Equal(1, CvRequestDataAccess.GetBinaryRequest(BinaryRequests.VideoChapter).Count)
    End Sub

    <Fact>
    Public Sub ByLibraryObjectReportListsEachUserOfTheRecord()
        ParseLog()
        LoadLibrary()
        SetCriteria(CvConstants.FILTER_ALL_USERS)
        Dim users = CvRequestDataAccess.GetRecordBinaryRequestGroupByUser(10).ToList()
        Assert.Equal({"amy", "bob"}, users.Select(Function(u) u.User.User))
        Assert.Equal({2, 1}, users.Select(Function(u) u.RequestInfoList.Count))
    End Sub

    Private Class StatusDisplay
        Implements IProgressDisplayer
        Public Property Message As String Implements IProgressDisplayer.Message
    End Class

    <Fact>
    Public Sub ExportFillsTheReportWorkbookWithTheFilteredFigures()
        ParseLog()
        LoadLibrary()
        CvLibraryData.RecordList.Add(30, New CvdbRecord With {.ID = 30, .Title = "Stars", .Package_Type = ClkPackage.ObjectType.Video})
        CvLibraryData.VideoChapterList.Add(301, New ClkPackage.Chapter With {.ID = 301, .RecordID = 30, .Title = "Nova"})
        Dim amy As New CvClientDetails With {.Domain = "SCHOOL", .User = "amy"}
        CvRequestData.DetailRequest.Add(New CvDetailRequest With {.Command = DetailRequests.Video, .RecordID = 30, .ClientDetails = amy, .RequestDate = New Date(2026, 3, 19)})
        CvRequestData.BinaryRequest.Add(New CvBinaryRequest With {.Command = BinaryRequests.VideoChapter, .BinaryFile = New CvBinaryFileInfo With {.ID = 301}, .ClientDetails = amy, .RequestDate = New Date(2026, 3, 19)})
        SetCriteria("amy")

        Dim services As New System.ComponentModel.Design.ServiceContainer()
        services.AddService(GetType(IProgressDisplayer), New StatusDisplay())
        Dim target = Path.Combine(Path.GetDirectoryName(CvLibraryServerInfo.RequestLogFilePath), "report.xls")
        Using exporter As New CvExportController(services)
            exporter.DestinationFilePath = target
            exporter.Start(Nothing)
            exporter.Wait()
        End Using

        Using stream = File.OpenRead(target)
            Dim workbook As New NPOI.HSSF.UserModel.HSSFWorkbook(stream)
            Dim summary = workbook.GetSheet("Summary")
            Assert.Equal("amy", summary.GetRow(3).GetCell(1).StringCellValue)
            Assert.Equal(2, summary.GetRow(7).GetCell(1).NumericCellValue)
            Dim videos = workbook.GetSheet("Videos")
            Assert.Equal({"Planets", "Stars"}, {videos.GetRow(3).GetCell(0).StringCellValue, videos.GetRow(4).GetCell(0).StringCellValue})
            Assert.Equal({2.0, 1.0}, {videos.GetRow(3).GetCell(1).NumericCellValue, videos.GetRow(4).GetCell(1).NumericCellValue})
        End Using
    End Sub

    <Fact>
    Public Sub ByLibraryObjectReportSkipsADownloadWithoutClientDetails()
        ParseLog()
        LoadLibrary()
        ' A log line with an empty client field: "1|101.mp4||2026-03-15|10:05".
        CvRequestData.BinaryRequest.Add(New CvBinaryRequest With {.Command = BinaryRequests.VideoChapter, .BinaryFile = New CvBinaryFileInfo With {.ID = 101}, .RequestDate = New Date(2026, 3, 15)})
        SetCriteria(CvConstants.FILTER_ALL_USERS)
        Dim users = CvRequestDataAccess.GetRecordBinaryRequestGroupByUser(10).ToList()
        Assert.Equal({"amy", "bob"}, users.Select(Function(u) u.User.User))
        Assert.Equal({2, 1}, users.Select(Function(u) u.RequestInfoList.Count))
    End Sub

    Private Shared Function FormControl(Of T)(ByVal form As UsageReportForm, ByVal name As String) As T
        Return CType(GetType(UsageReportForm).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), T)
    End Function

    <Fact>
    Public Sub LibraryTabListsTheUsersOfTheDatesChosenThere()
        ParseLog()
        LoadLibrary()
        CvLibraryData.CategoryList = New Dictionary(Of Integer, CvCategory)
        Using form As New UsageReportForm()
            ' The tab raises its change (which builds the tree) once it has its window.
            Assert.NotEqual(IntPtr.Zero, FormControl(Of TabControl)(form, "tabMain").Handle)
            FormControl(Of TabControl)(form, "tabMain").SelectedIndex = 1
            ' The dates are set before a record is picked, then changed with it picked.
            FormControl(Of DateTimePicker)(form, "dtpDateToLib").Value = New Date(2026, 12, 31)
            FormControl(Of DateTimePicker)(form, "dtpDateFromLib").Value = New Date(2026, 3, 16)
            Dim tree = FormControl(Of TreeView)(form, "tvLibraryRecords")
            tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Planets")
            Dim users = FormControl(Of ListView)(form, "lvVideoAccessedLib")
            Assert.Equal({"SCHOOL\amy", "SCHOOL\bob"}, users.Items.Cast(Of ListViewItem).Take(2).Select(Function(i) i.Text))
            Assert.Equal({"1", "1", "2"}, users.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
            FormControl(Of DateTimePicker)(form, "dtpDateFromLib").Value = New Date(2026, 3, 1)
            Assert.Equal({"2", "1", "3"}, users.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
        End Using
    End Sub

End Class
