Imports System.IO
Imports System.Xml
Imports CalbeVex
Imports OBLETRA
Imports Xunit

Public Class OBLETRATests

    <Fact>
    Public Sub CultureFollowsTheCountryCode()
        Dim nz As New CV247CultureInfo(CV247Constants.NZL_COUNTRY_CODE)
        nz.SetCulture()
        Assert.Equal("en-NZ", nz.DotNetCultureInfo.Name)
        Assert.True(nz.IsCountryCodeNZL)

        Dim other As New CV247CultureInfo(1)
        other.SetCulture()
        Assert.Null(other.DotNetCultureInfo)
        Assert.False(other.IsCountryCodeNZL)
    End Sub

    <Fact>
    Public Sub XmlSerializeHelperRoundTripsUnderTheGivenElementName()
        Dim doc As New XmlDocument()
        Dim element As XmlElement = XmlSerializeHelper.Serialize(New HardDriveSpace("E", 500, 120), doc, "Disk")
        Assert.Equal("Disk", element.Name)

        Dim back As HardDriveSpace = DirectCast(XmlSerializeHelper.Deserialize(GetType(HardDriveSpace), element), HardDriveSpace)
        Assert.Equal("E", back.diskLetter)
        Assert.Equal(500L, back.totalDiskSpace)
        Assert.Equal(120L, back.currentDiskSpace)
    End Sub

    <Fact>
    Public Sub FrequenciesMatchOnlyWithinTheCountryTolerance()
        Assert.True(FrequencyComparer.IsEquals(61, 1000UI, 1125UI))
        Assert.False(FrequencyComparer.IsEquals(61, 1000UI, 1050UI))
        Assert.False(FrequencyComparer.IsEquals(64, 1000UI, 1125UI))
        Assert.Equal(New Integer() {500, 333, 667}, FrequencyComparer.GetAcceptableFrequencies(44, 500UI))
    End Sub

    <Fact>
    Public Sub UtilityDatesRoundTripAndBadTextFollowsTheErrorFlag()
        Dim utility As OBLETRA.Utility.CalbeVex = CalbeVex.Instance()
        Assert.Same(utility, CalbeVex.CalbeVex.Instance())
        Dim stamp As New DateTime(2010, 2, 3, 20, 0, 5)
        Assert.Equal("2010-02-03T20:00:05", utility.ToDateTimeString_ISO8601(stamp))
        Assert.Equal(stamp, utility.ParseDate(utility.ToDateTimeString_ISO8601(stamp), True))
        Assert.Equal(stamp.Date, utility.ParseDate(utility.ToShortDateString(stamp), True))
        Assert.Equal(DateTime.MinValue, utility.ParseDate("no date", False))
        Assert.Throws(Of FormatException)(Function() utility.ParseDate("no date", True))
    End Sub

    <Fact>
    Public Sub UtilitySizesAndSpansReadAsText()
        Dim utility As OBLETRA.Utility.CalbeVex = CalbeVex.Instance()
        Assert.Equal("1.5 GB", utility.GetFormattedHDSpace(1610612736UL))
        Assert.Equal("512 bytes", utility.GetFormattedHDSpace(512UL))
        Assert.Equal("1 hour 30 minutes", utility.ToReadableString(New TimeSpan(1, 30, 0)))
        Assert.Equal("0 seconds", utility.ToReadableString(TimeSpan.Zero))
        Assert.Equal("Low space", utility.UppercaseFirstLetter("low space"))
    End Sub

    <Fact>
    Public Sub DeleteCapturedFileSetRemovesOnlyThatCapture()
        Dim folder As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "cv_" & Guid.NewGuid().ToString("N")))
        folder.Create()
        For Each name As String In {"show.ts", "show.srt", "show.xml", "other.ts"}
            File.WriteAllText(Path.Combine(folder.FullName, name), name)
        Next

        CalbeVex.Instance().DeleteCapturedFileSet(New FileInfo(Path.Combine(folder.FullName, "show.ts")))

        Assert.Equal(New String() {"other.ts"}, folder.GetFiles().Select(Function(f) f.Name).ToArray())
    End Sub

    <Fact>
    Public Sub ScanProgressWrittenByTheTunerIsReadByTheRecorder()
        Dim utility As OBLETRA.Utility.CalbeVex = CalbeVex.Instance()
        Dim progressFile As FileInfo = utility.GetTunerScanDVBTProgressFile(utility.GetALROTIAFileWatchDirectory().FullName, 6)
        Try
            utility.WriteXmlDVRScanDVBTProgress(6, New XmlDVRScanDVBTProgress() With {.ScanProgress = 40, .NumberOfChannelsFound = 12})
            Dim progress As XmlDVRScanDVBTProgress = utility.ReadXmlDVRScanDVBTProgress(6)
            Assert.Equal(40, progress.ScanProgress)
            Assert.Equal(12, progress.NumberOfChannelsFound)
        Finally
            progressFile.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub TrackManagerListsATrackUntilItsProviderIsDisposed()
        Dim manager As New TrackManager()
        Dim provider As ITrackProvider = manager.CreateProvider("Import", "Video", 0, 100, 5, "Running")
        Dim listener As ITrackListener = manager.GetListeners().Single()
        Assert.Equal("Video", listener.Category)
        Assert.Equal(5, listener.Value)
        Assert.Equal("Running", listener.Status)

        provider.Dispose()
        Dim waited As Integer = 0
        While manager.GetListeners().Length > 0 AndAlso waited < 5000
            Threading.Thread.Sleep(50)
            waited += 50
        End While
        Assert.Empty(manager.GetListeners())
    End Sub

    <Fact>
    Public Sub LicenceCheckRefusesEvenWithALicenceFilePresent()
        Permission.Activate(New Byte() {1, 2, 3, 4})
        Try
            Assert.False(Permission.IsValid())
            Assert.Throws(Of InvalidLicenseKeyException)(Sub() Permission.Validate())
        Finally
            Permission.Deactivate()
        End Try
    End Sub

    <Fact>
    Public Sub ProxyDialogKeepsTheManualProxyWhileTheScriptIsUsed()
        Dim keyName As String = "Software\ElvaRia\ElvaRia 24-7"
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(keyName)
            key.SetValue("useProxyServer", "1")
            key.SetValue("useAutoProxy", "1")
            key.SetValue("autoProxyAddress", "http://proxy.school/old.pac")
            key.SetValue("proxyAddress", "http://proxy.school")
            key.SetValue("proxyPort", "8080")
        End Using
        Try
            Using dialog As New frmServerOptions(False)
                dialog.Show()
                Dim control = Function(name As String) CType(GetType(frmServerOptions).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog), Control)
                control("autoProxyTxtBox").Text = "http://proxy.school/new.pac"
                CType(control("btnOk"), Button).PerformClick()
            End Using
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyName)
                Assert.Equal("http://proxy.school/new.pac", key.GetValue("autoProxyAddress"))
                Assert.Equal("http://proxy.school", key.GetValue("proxyAddress"))
                Assert.Equal("8080", key.GetValue("proxyPort"))
            End Using
        Finally
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyName, True)
                For Each name As String In {"useProxyServer", "useAutoProxy", "autoProxyAddress", "proxyAddress", "proxyPort", "proxyUser", "proxyPass"}
                    key.DeleteValue(name, False)
                Next
            End Using
        End Try
    End Sub

End Class
