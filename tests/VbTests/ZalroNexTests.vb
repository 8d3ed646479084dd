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

    <Fact>
    Public Sub ExchangePostTestTakesAChunkedOkReplyAsSuccess()
        Dim names As String() = {"useProxyServer", "proxyAddress", "proxyPort", "ProxyUser", "ProxyPass"}
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey(LibraryKey)
        Dim saved As Object() = names.Select(Function(n) key.GetValue(n)).ToArray()
        ' The library proxy points at this machine; it answers each POST with a chunked "OK".
        Dim proxy As New Sockets.TcpListener(IPAddress.Loopback, 0)
        proxy.Start()
        Dim answering As New Threading.Thread(
            Sub()
                Try
                    Do
                        Using client = proxy.AcceptTcpClient(), stream = client.GetStream()
                            Dim request As New Text.StringBuilder
                            Dim buffer(4095) As Byte
                            Dim read As Integer
                            Do
                                read = stream.Read(buffer, 0, buffer.Length)
                                request.Append(Text.Encoding.ASCII.GetString(buffer, 0, read))
                            Loop Until read = 0 OrElse request.ToString().EndsWith("TEST")
                            Dim reply = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Transfer-Encoding: chunked" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "2" & vbCrLf & "OK" & vbCrLf & "0" & vbCrLf & vbCrLf)
                            stream.Write(reply, 0, reply.Length)
                        End Using
                    Loop
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        answering.Start()
        Dim form As New ProxyTest()
        Try
            ZalroNexObject.SetRenvoVelProxySettings("127.0.0.1", CStr(DirectCast(proxy.LocalEndpoint, IPEndPoint).Port), "", "", True)
            form.Show()
            DirectCast(form.Controls.Find("RadioButton1", True)(0), RadioButton).Checked = True
            DirectCast(form.Controls.Find("Button1", True)(0), Button).PerformClick()
            Dim result As String = form.Controls.Find("resultTextBox", True)(0).Text
            Assert.Equal(3, result.Split({"Target URL was successfully contacted"}, StringSplitOptions.None).Length - 1)
        Finally
            form.Close()
            proxy.Stop()
            For i As Integer = 0 To names.Length - 1
                If saved(i) Is Nothing Then key.DeleteValue(names(i), False) Else key.SetValue(names(i), saved(i))
            Next
            key.Close()
        End Try
    End Sub

End Class
