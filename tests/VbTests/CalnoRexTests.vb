Imports System.IO
Imports CalnoRex
Imports Microsoft.Win32
Imports Xunit

Public Class CalnoRexTests

    <Fact>
    Public Sub GroupBitsDecideContentAndLessonPermission()
        Using manager As New AccessManager(Nothing)
            ' A node allows groups 1 and 4 (value 5): a user in group 4 is in, one in group 2 is not.
            Assert.True(manager.DoesUserHavePermission(4, 5))
            Assert.False(manager.DoesUserHavePermission(2, 5))
            Assert.False(manager.DoesUserHavePermission(6, 0))
        End Using
    End Sub

    <Fact>
    Public Sub WithNothingCachedNoUserHasAnyPermissionOrRating()
        Using manager As New AccessManager(Nothing)
            Assert.False(manager.DoesUserHavePermission("kim", 1))
            Assert.Equal(0, manager.GetUserPermission("kim"))
            Assert.False(manager.DoesUserHaveRatingsPermission("kim", 3))
        End Using
    End Sub

    <Fact>
    Public Sub LdapHostsAreSavedInHostsXmlAndReadBackWithTheirPasswords()
        ' The configuration folder follows the library database path, read once (remoteDatabasePath here).
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
        Dim setHere As Boolean = String.IsNullOrEmpty(CStr(key.GetValue("remoteDatabasePath")))
        If setHere Then key.SetValue("remoteDatabasePath", Path.Combine(Path.GetTempPath(), "CalnoRexTests", "CVDB.mdb"))
        Dim hostsFile As String
        Try
            hostsFile = CvLibraryServerInfo.HostConfigurationFilePath
        Finally
            If setHere Then key.DeleteValue("remoteDatabasePath", False)
            key.Close()
        End Try
        Dim address As String = "LDAP://dc" & Guid.NewGuid().ToString("N") & ".school.test/DC=school,DC=test"
        Dim host As New LdapHostInfo With {.Address = address, .UserName = "CN=Reader", .Password = "pa55"}

        AccessManagerConfigurationManager.AddLdapHostToXml(host)
        Dim saved As LdapHostInfo = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML().Single(Function(h) h.Address = address)
        Assert.Equal("CN=Reader", saved.UserName)
        Assert.Equal("pa55", saved.Password)

        ' An update finds the stored host by its old values and keeps the password hidden on disk.
        Dim changed As New LdapHostInfo With {.Address = address, .UserName = "CN=Reader", .Password = "n3w"}
        Assert.True(AccessManagerConfigurationManager.UpdateLdapHostFromXml(saved, changed))
        Assert.False(AccessManagerConfigurationManager.UpdateLdapHostFromXml(saved, changed))
        Assert.Equal("n3w", AccessManagerConfigurationManager.ReadLDAPHostsListFromXML().Single(Function(h) h.Address = address).Password)
        Assert.DoesNotContain("n3w", File.ReadAllText(hostsFile))
    End Sub

    <Fact>
    Public Sub AFailedRefreshOfTheCachedTablesIsRaisedToTheCaller()
        ' MellaLix moves a folder and then propagates its permissions from these tables; it must hear that they are empty.
        Using manager As New AccessManager(Nothing)
            Assert.ThrowsAny(Of Exception)(Sub() manager.RefreshDatasetConnectionless(1))
        End Using
    End Sub

    <Fact>
    Public Sub AHostsXmlThatFailsToParseIsLeftAsItIs()
        Dim hostsFile As String = HostsXmlPath()
        Dim kept As Byte() = If(File.Exists(hostsFile), File.ReadAllBytes(hostsFile), Nothing)
        Dim halfWritten As String = "<NewDataSet><LDAPHost><LDAPHostAddress>LDAP://dc1/DC=school"
        Try
            File.WriteAllText(hostsFile, halfWritten)
            Assert.ThrowsAny(Of Exception)(Sub() AccessManagerConfigurationManager.ReadLDAPHostsListFromXML())
            Assert.Equal(halfWritten, File.ReadAllText(hostsFile))
        Finally
            If kept Is Nothing Then File.Delete(hostsFile) Else File.WriteAllBytes(hostsFile, kept)
        End Try
    End Sub

    <Fact>
    Public Sub AnUpdateFindsTheHostWhosePasswordMatchesInCase()
        HostsXmlPath()
        Dim address As String = "LDAP://dc" & Guid.NewGuid().ToString("N") & ".school.test/DC=school,DC=test"
        AccessManagerConfigurationManager.AddLdapHostToXml(New LdapHostInfo With {.Address = address, .UserName = "CN=Reader", .Password = "Secret"})
        AccessManagerConfigurationManager.AddLdapHostToXml(New LdapHostInfo With {.Address = address, .UserName = "CN=Reader", .Password = "secret"})

        Dim old As New LdapHostInfo With {.Address = address, .UserName = "CN=Reader", .Password = "secret"}
        Assert.True(AccessManagerConfigurationManager.UpdateLdapHostFromXml(old, New LdapHostInfo With {.Address = address, .UserName = "CN=Reader", .Password = "n3w"}))
        Dim passwords As String() = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML().Where(Function(h) h.Address = address).Select(Function(h) h.Password).ToArray()
        Assert.Equal({"Secret", "n3w"}, passwords)
    End Sub

    <Fact>
    Public Sub APasswordWithNonLatinLettersIsReadBackUnchanged()
        HostsXmlPath()
        Dim address As String = "LDAP://dc" & Guid.NewGuid().ToString("N") & ".school.test/DC=school,DC=test"
        AccessManagerConfigurationManager.AddLdapHostToXml(New LdapHostInfo With {.Address = address, .UserName = "CN=Reader", .Password = "Пароль€1"})
        Assert.Equal("Пароль€1", AccessManagerConfigurationManager.ReadLDAPHostsListFromXML().Single(Function(h) h.Address = address).Password)
    End Sub

    ''' <summary>
    ''' hosts.xml beside the library database, which is read once (remoteDatabasePath here).
    ''' </summary>
    Private Shared Function HostsXmlPath() As String
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
        Dim setHere As Boolean = String.IsNullOrEmpty(CStr(key.GetValue("remoteDatabasePath")))
        If setHere Then key.SetValue("remoteDatabasePath", Path.Combine(Path.GetTempPath(), "CalnoRexTests", "CVDB.mdb"))
        Try
            Return CvLibraryServerInfo.HostConfigurationFilePath
        Finally
            If setHere Then key.DeleteValue("remoteDatabasePath", False)
            key.Close()
        End Try
    End Function

    <Fact>
    Public Sub ChaptersAndResourcesOfTwoTitlesWithOneIdAreOrderedButNotEqual()
        ' A saved tree selection is matched by these comparers, and the chapter and resource IDs of
        ' two titles can be the same (an audio chapter and a video chapter, say).
        Dim chapters As New chapterComparer()
        Dim videoChapter As New LibraryObjectChapterNode(7, "Intro", 12, 5, 1)
        Dim audioChapter As New LibraryObjectChapterNode(7, "Intro", 30, 5, 3)
        Assert.Equal(0, chapters.Compare(videoChapter, New LibraryObjectChapterNode(7, "Intro", 12, 5, 1)))
        Assert.NotEqual(0, chapters.Compare(videoChapter, audioChapter))
        Assert.Equal(-chapters.Compare(videoChapter, audioChapter), chapters.Compare(audioChapter, videoChapter))

        Dim resources As New resourceComparer()
        Dim first As New LibraryObjectResourceNode(4, "Notes", 12, 5)
        Dim second As New LibraryObjectResourceNode(4, "Notes", 30, 5)
        Assert.Equal(0, resources.Compare(first, New LibraryObjectResourceNode(4, "Notes", 12, 5)))
        Assert.NotEqual(0, resources.Compare(first, second))
        Assert.Equal(-resources.Compare(first, second), resources.Compare(second, first))
    End Sub

End Class
