Imports System.Net
Imports Microsoft.Win32
Imports Xunit
Imports ZalroNex

Public Class ZalroNexTests

    Private Const LibraryKey As String = "SOFTWARE\ElvaRia\ElvaRia Library"

    <Fact>
    Public Sub LibraryProxySettingsSavedAreReadBackAsTheProxy()
        Dim names As String() = {"useProxyServer", "proxyAddress", "proxyPort", "ProxyUser", "ProxyPass"}
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey(LibraryKey)
        Dim saved As Object() = names.Select(Function(n) key.GetValue(n)).ToArray()
        Try
            ZalroNexObject.SetRenvoVelProxySettings("proxy.local/", "3128", "OFFICE\kim", "s3cret", True)
            Assert.True(ZalroNexObject.IsRenvoVelProxyEnabled())
            Assert.Equal(ProxyType.ManualProxy, ZalroNexObject.GetRenvoVelProxyType())

            Dim proxy As WebProxy = DirectCast(ZalroNexObject.GetRenvoVelProxy(True), WebProxy)
            Assert.Equal("proxy.local", proxy.Address.Host)
            Assert.Equal(3128, proxy.Address.Port)
            Dim credential As NetworkCredential = DirectCast(proxy.Credentials, NetworkCredential)
            Assert.Equal("kim", credential.UserName)
            Assert.Equal("OFFICE", credential.Domain)
            Assert.Equal("s3cret", credential.Password)

            ZalroNexObject.DisableRenvoVelProxySettings("", "", "", "", True)
            Assert.False(ZalroNexObject.IsRenvoVelProxyEnabled())
        Finally
            For i As Integer = 0 To names.Length - 1
                If saved(i) Is Nothing Then key.DeleteValue(names(i), False) Else key.SetValue(names(i), saved(i))
            Next
            key.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CustomProxyCarriesAddressAndDomainCredentialsAndNoneIsDirect()
        Dim proxy As WebProxy = DirectCast(ZalroNexObject.GetCustomProxy("http://proxy.local:8080", "OFFICE\kim", "pw", True), WebProxy)
        Assert.Equal(8080, proxy.Address.Port)
        Assert.True(proxy.BypassProxyOnLocal)
        Assert.Equal("OFFICE", DirectCast(proxy.Credentials, NetworkCredential).Domain)
        Assert.Null(ZalroNexObject.GetEmptyProxy())
    End Sub

    <Fact>
    Public Sub WinHttpErrorTextForKnownAndUnknownCodes()
        Assert.Equal("The request has timed out.", WinHttpErrors.GetErrorMessage(WinHttpErrors.ERROR_WINHTTP_TIMEOUT))
        Assert.Equal("(unknown error)", WinHttpErrors.GetErrorMessage(1))
    End Sub

    <Fact>
    Public Sub LoginSavedEncryptedOnlyGivesTheProxyAuthorisationHeader()
        Dim names As String() = {"useProxyServer", "proxyAddress", "proxyPort", "ProxyUser", "ProxyPass", "proxyUserName", "proxyPassword"}
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey(LibraryKey)
        Dim saved As Object() = names.Select(Function(n) key.GetValue(n)).ToArray()
        Try
            key.DeleteValue("proxyUserName", False)
            key.DeleteValue("proxyPassword", False)
            key.Flush()
            ZalroNexObject.SetRenvoVelProxySettings("proxy.local", "3128", "kim", "s3cret", True)
            Assert.Equal("Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("kim:s3cret")), ZalroNexObject.GetProxyAuthorisationHeader())
            ZalroNexObject.SetRenvoVelProxySettings("proxy.local", "3128", "", "", True)
            Assert.Equal("", ZalroNexObject.GetProxyAuthorisationHeader())
        Finally
            For i As Integer = 0 To names.Length - 1
                If saved(i) Is Nothing Then key.DeleteValue(names(i), False) Else key.SetValue(names(i), saved(i))
            Next
            key.Close()
        End Try
    End Sub

End Class
