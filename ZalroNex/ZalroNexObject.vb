' Builds System.Net proxy objects and proxy credentials from several sources: settings under two
' HKLM keys (the Library key and the 24-7 key), the per-user Internet Settings, a PAC script
' evaluated through WinHTTP, or values the caller passes in. It can also write the Library
' settings back. Each function is Shared and opens and closes its own registry key, so no state is
' kept between calls except ServicePointManager.Expect100Continue. Every function that returns a
' proxy object, apart from GetEmptyProxy, resets that setting from the registry. Stored
' credentials are read as plain values unless an encrypted binary value is present, which
' SimpleDecrypt turns back into text. The address and credential readers call
' CheckLibraryRegistryKeys or Check247RegistryKeys first, so a missing key or a missing address or
' port value surfaces as one wrapped exception.
Imports System.Net
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System

''' <summary>
''' Most builders return a new WebProxy. The two Internet Settings variants instead return
''' WebRequest.DefaultWebProxy, and GetEmptyProxy returns Nothing.
''' </summary>
Public Class ZalroNexObject

    'gets project in using the proxy server
    Public Shared Function GetRenvoVelProxy(ByVal bypassOnLocal As Boolean) As System.Net.IWebProxy

        ' This starts as an empty string, not Nothing, so the credential step below passes a
        ' domain that stays empty unless the user name held exactly one backslash.
        Dim userDomain As String = ""

        Dim userName As String = ""
        Dim proxyAddress As String = ""
        Dim proxyPort As String = ""
        Dim userPassword As String = ""
        Dim currentProxy As WebProxy
        Dim renvoVel As RegistryKey = Nothing
        Try
            'For safeggard
            ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")

            ' Runs before the key is opened. It throws with its "Cannot access" message if the key,
            ' proxyAddress or proxyPort is absent, even in PAC mode where they are not used.
            ' Presence is all it checks, so empty strings pass.
            CheckLibraryRegistryKeys()
            renvoVel = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
            ' The default "" is used only when the value is absent, and the check above has
            ' already thrown in that case; the Object result is converted to String by late
            ' binding.
            proxyAddress = renvoVel.GetValue("proxyAddress", "")

            ' At most one trailing separator of each kind is removed, forward slash first. For
            ' example, "proxyhost/" becomes "proxyhost", while "proxyhost//" keeps one slash.
            If proxyAddress.EndsWith("/") Then
                proxyAddress = proxyAddress.Remove(proxyAddress.LastIndexOf("/"), 1)
            End If

            If proxyAddress.EndsWith("\") Then
                proxyAddress = proxyAddress.Remove(proxyAddress.LastIndexOf("\"), 1)
            End If

            ' Despite its name, this holds the full host:port string that the manual WebProxy is
            ' built from. For example, address "proxyhost" and port "8080" give "proxyhost:8080".
            proxyPort = proxyAddress & ":" & renvoVel.GetValue("proxyPort", "")
            ' The plain proxyUserName and proxyPassword values are the fallback. A non-empty
            ' encrypted ProxyUser or ProxyPass binary value replaces them below.
            userName = renvoVel.GetValue("proxyUserName", "")

            userPassword = renvoVel.GetValue("proxyPassword", "")

            If Not renvoVel.GetValue("ProxyUser") Is Nothing AndAlso renvoVel.GetValue("ProxyUser").length > 0 Then
                userName = SimpleDecrypt(renvoVel.GetValue("ProxyUser")).Trim()
            End If
            If Not renvoVel.GetValue("ProxyPass") Is Nothing AndAlso renvoVel.GetValue("ProxyPass").length > 0 Then
                userPassword = SimpleDecrypt(renvoVel.GetValue("ProxyPass")).Trim()
            End If

            If userName.Split("\").Length = 2 Then
                userDomain = userName.Split("\").GetValue(0)
                userName = userName.Split("\").GetValue(1)
            End If

            ' Equals is called on the raw Object from GetValue, so only a string value "1" selects
            ' PAC mode. In PAC mode the address and port read above are ignored, and bypassOnLocal
            ' is forced to False.
            If renvoVel.GetValue("useAutoProxy", "0").Equals("1") Then
                currentProxy = GetAutoProxy(renvoVel.GetValue("autoProxyAddress", ""), False)
            Else
                currentProxy = New WebProxy(proxyPort, bypassOnLocal)
            End If

            ' Credentials are applied after either branch, so PAC and manual proxies carry the
            ' same stored name and password.
            If userDomain Is Nothing Then
                currentProxy.Credentials = New NetworkCredential(userName.Trim, userPassword.Trim)
            Else
                currentProxy.Credentials = New NetworkCredential(userName.Trim, userPassword.Trim, userDomain.Trim)
            End If

            Return currentProxy

        Catch ex As System.Exception
            Throw ex
        Finally
            ' The key is closed on every path, including when a read or the proxy build throws.
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
        End Try

    End Function

    'gets the proxy server address and port specified as an address:port pair
    Public Shared Function GetRenvoVelProxyAddress(ByVal bypassOnLocal As Boolean) As String

        ' Returns only the host:port string, trimmed the same way as in GetRenvoVelProxy. It reads
        ' no credentials and does not look at useAutoProxy.
        Dim renvoVel As RegistryKey = Nothing
        Try
            CheckLibraryRegistryKeys()
            renvoVel = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
            Dim proxyAddress As String = renvoVel.GetValue("proxyAddress", "")

            If proxyAddress.EndsWith("/") Then
                proxyAddress = proxyAddress.Remove(proxyAddress.LastIndexOf("/"), 1)
            End If

            If proxyAddress.EndsWith("\") Then
                proxyAddress = proxyAddress.Remove(proxyAddress.LastIndexOf("\"), 1)
            End If

            ' An empty proxyPort value passes the key check and yields a trailing colon, for
            ' example "proxyhost:".
            Dim proxyPort As String = proxyAddress & ":" & renvoVel.GetValue("proxyPort", "")

            Return proxyPort

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
        End Try

    End Function

    'gets project 24-7 in using the proxy server
    Public Shared Function Get247Proxy(ByVal bypassOnLocal As Boolean) As System.Net.IWebProxy

        ' As in GetRenvoVelProxy, the domain stays an empty string unless the user name splits
        ' into exactly two parts.
        Dim userDomain As String = String.Empty

        Dim proxyHost As String
        Dim proxyServer As String
        Dim proxyUsername As String
        Dim proxyPassword As String
        Dim obletra As RegistryKey = Nothing
        Dim proxyPasswordEncrypted As String
        Dim proxyUserNameEncrypted As String
        Dim currentProxy As WebProxy
        Try
            'For safeguard
            ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")

            ' Log has an empty body, so these trace calls have no run-time effect; they only mark
            ' the steps of the read.
            Log("Get247Proxy started..")
            Check247RegistryKeys()
            Log("Check247RegistryKeys done..")
            ' Reads the 24-7 key using the same value names that GetRenvoVelProxy reads from the
            ' Library key.
            obletra = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia 24-7")
            Log("registry key is opened.")
            proxyHost = obletra.GetValue("proxyAddress", "")

            If proxyHost.EndsWith("/") Then
                proxyHost = proxyHost.Remove(proxyHost.LastIndexOf("/"), 1)
            End If

            If Not IsNothing(proxyHost) Then
                Log("proxyHost = " & proxyHost)
            Else
                Log("proxyHost is nothing ")
            End If

            If proxyHost.EndsWith("\") Then
                proxyHost = proxyHost.Remove(proxyHost.LastIndexOf("\"), 1)
            End If

            proxyServer = proxyHost & ":" & obletra.GetValue("proxyPort", "")
            If Not IsNothing(proxyServer) Then
                Log("proxyServer = " & proxyServer)
            Else
                Log("proxyServer is nothing ")
            End If


            ' A failure reading or decrypting ProxyUser is swallowed and leaves the user name
            ' empty, which discards the plain proxyUserName too, so the proxy is still built.
            Try
                proxyUsername = obletra.GetValue("proxyUserName", "")

                ' Here the encrypted value is used whenever it exists, even if it is zero-length.
                ' It is cast explicitly to a byte array, so a value stored as a string throws and
                ' lands in the Catch.
                If Not obletra.GetValue("ProxyUser") Is Nothing Then
                    proxyUserNameEncrypted = SimpleDecrypt(CType(obletra.GetValue("ProxyUser"), Byte()))
                    If Not IsNothing(proxyUserNameEncrypted) Then
                        proxyUsername = proxyUserNameEncrypted.Trim()
                    End If
                End If
            Catch ex As Exception
                proxyUsername = ""
                Log("Encountered an exception in retrieving ProxyUser value." & vbCrLf & ex.ToString())
            End Try
            If Not IsNothing(proxyUsername) Then
                Log("ProxyUser = " & proxyUsername)
            Else
                Log("ProxyUser is nothing ")
            End If

            ' The password follows the same rule as the user name, but its failure is not logged.
            Try
                proxyPassword = obletra.GetValue("proxyPassword", "")

                If Not obletra.GetValue("ProxyPass") Is Nothing Then
                    proxyPasswordEncrypted = SimpleDecrypt(CType(obletra.GetValue("ProxyPass"), Byte()))
                    If Not IsNothing(proxyPasswordEncrypted) Then
                        proxyPassword = proxyPasswordEncrypted.Trim()
                    End If
                End If
            Catch ex As Exception
                proxyPassword = ""
            End Try
            If Not IsNothing(proxyPassword) Then
                ' Only a mask is ever passed to Log, never the password itself.
                Log("proxyPassword = ********")

            Else
                Log("proxyPassword is nothing ")
            End If

            If proxyUsername.Split("\").Length = 2 Then
                userDomain = proxyUsername.Split("\").GetValue(0)
                proxyUsername = proxyUsername.Split("\").GetValue(1)
            End If

            If Not IsNothing(userDomain) Then
                Log("proxyDomain = " & userDomain)
            Else
                Log("proxyDomain is nothing ")
            End If

            If Not IsNothing(proxyUsername) Then
                Log("proxyUsername = " & proxyUsername)
            Else
                Log("proxyUsername is nothing ")
            End If

            ' As in GetRenvoVelProxy, only a string value "1" in useAutoProxy selects the PAC
            ' path.
            If obletra.GetValue("useAutoProxy", "0").Equals("1") Then
                currentProxy = GetAutoProxy(obletra.GetValue("autoProxyAddress", ""), False)
                Log("currentProxy is created from GetAutoProxy")
            Else
                currentProxy = New WebProxy(proxyServer, bypassOnLocal)
                Log("currentProxy is created from WebProxy")
            End If

            If userDomain Is Nothing Then
                currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim)
                Log("currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim)")
            Else
                currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim, userDomain.Trim)
                Log("currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim, proxyDomain.Trim)")
            End If
            Log("Return currentProxy")
            Return currentProxy

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not obletra Is Nothing Then
                obletra.Close()
            End If
        End Try
    End Function


    'get internet explorer proxy - use methods IsIEProxySettingEnabled or IsIEAutoProxySettingEnabled to determine whether there is a proxy
    Public Shared Function GetInternetExplorerProxy() As System.Net.IWebProxy

        'for safeguard
        ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
        ' DefaultWebProxy may be Nothing if the process default proxy has been cleared; callers
        ' must allow for that.
        Return System.Net.WebRequest.DefaultWebProxy
    End Function

    'similar to above, except credentials will be overriden
    Public Shared Function GetInternetExplorerProxy(ByVal proxyUsername As String, ByVal proxyPassword As String, ByVal bypassOnLocal As Boolean) As System.Net.IWebProxy
        'for safeguard
        ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
        Dim currentProxy As IWebProxy = Nothing
        Dim proxyDomain As String = String.Empty

        Try
            ' Credentials are set on the shared default object itself, so later requests that use
            ' the default proxy also send these credentials.
            currentProxy = System.Net.WebRequest.DefaultWebProxy
            If currentProxy Is Nothing Then
                Return Nothing
            End If

            If proxyUsername.Split("\").Length = 2 Then
                proxyDomain = proxyUsername.Split("\").GetValue(0)
                proxyUsername = proxyUsername.Split("\").GetValue(1)
            End If

            If proxyDomain Is Nothing Then
                currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim)
            Else
                currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim, proxyDomain.Trim)
            End If

            Return currentProxy

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    'no need for proxy
    Public Shared Function GetEmptyProxy() As System.Net.IWebProxy
        ' Nothing as a request's Proxy means a direct connection with no proxy.
        Return Nothing
    End Function

    'get auto proxy retruning only address 
    Public Shared Function GetAutoProxyAddress(ByVal DestinationUrl As String, ByVal PacURI As String) As String
        ' Opens a WinHTTP session with the automatic-proxy access type and a fixed agent string.
        ' The handle is closed in the Finally even when the lookup throws.
        Dim hSession As IntPtr = Win32Api.WinHttpOpen("User", Win32Api.WinhttpAccessType.WINHTTP_ACCESS_TYPE_AUTOMATIC_PROXY, IntPtr.Zero, IntPtr.Zero, 0)
        Dim oOptions As New Win32Api.WINHTTP_AUTOPROXY_OPTIONS
        Dim oProxyInfo As New Win32Api.WINHTTP_PROXY_INFO
        Dim bReturn As Boolean

        oOptions.dwFlags = &H2          'flags = WINHTTP_AUTOPROXY_CONFIG_URL
        oOptions.dwAutoDetectFlags = 3  'autodetection flags -> both DHCP and DNS
        ' Only the config-URL flag is set, so the PAC file at PacURI is the only source consulted.
        oOptions.lpszAutoConfigUrl = PacURI

        Try
            ' WinHTTP downloads and runs the PAC script for DestinationUrl and writes the chosen
            ' proxy into oProxyInfo. A False return becomes an exception that carries
            ' WinHttpErrors' text for the last Win32 error code.
            bReturn = Win32Api.WinHttpGetProxyForUrl(hSession, DestinationUrl, oOptions, oProxyInfo)
            If Not bReturn Then
                Dim dwError As Integer = Marshal.GetLastWin32Error()
                Dim strErrorMessage As String = String.Format("Unable to get proxy url from automatic script configuration. {0} (error code: {1})", WinHttpErrors.GetErrorMessage(dwError), dwError)
                Throw New Exception(strErrorMessage)
            End If
        Finally
            Win32Api.WinHttpCloseHandle(hSession)
        End Try

        ' The proxy string is returned unparsed, exactly as WinHTTP wrote it, and the GetAutoProxy
        ' overloads hand it straight to the WebProxy constructor.
        Return oProxyInfo.lpszProxy
    End Function

    'return the web proxy object when direct URL and URL that hosts PAC file (Automatic for one way or another) are given
    Public Shared Function GetAutoProxy(ByVal autoProxyURL As String, ByVal bypassOnLocal As Boolean) As WebProxy

        'for safegaurd
        ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
        ' The script is evaluated for one fixed destination URL, so this single answer is applied
        ' to every request made through the returned proxy, whatever host it targets.
        Dim currentProxy As New WebProxy(GetAutoProxyAddress("http://www.elvaria.com.au", autoProxyURL), bypassOnLocal)

        Return currentProxy

    End Function


    ''' <summary>
    ''' Return the web proxy based on the autoproxy url and proxy credentials request.
    ''' Use GetAutoProxy(ByVal autoProxyURL As String, ByVal bypassOnLocal As Boolean) if you dont need to override the global proxy credentials.
    ''' </summary>
    ''' <param name="autoProxyURL"></param>
    ''' <param name="proxyUsername"></param>
    ''' <param name="proxyPassword"></param>
    ''' <param name="bypassOnLocal"></param>
    ''' <returns></returns>
    ''' <remarks>Override the global proxy credentials</remarks>
    Public Shared Function GetAutoProxy(ByVal autoProxyURL As String, ByVal proxyUsername As String, ByVal proxyPassword As String, ByVal bypassOnLocal As Boolean) As System.Net.IWebProxy

        Dim currentProxy As IWebProxy = Nothing
        Dim proxyDomain As String = String.Empty

        Try
            'for safegaurd
            ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
            currentProxy = New WebProxy(GetAutoProxyAddress("http://www.elvaria.com.au", autoProxyURL), bypassOnLocal)

            If proxyUsername.Split("\").Length = 2 Then
                proxyDomain = proxyUsername.Split("\").GetValue(0)
                proxyUsername = proxyUsername.Split("\").GetValue(1)
            End If

            If proxyDomain Is Nothing Then
                currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim)
            Else
                currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim, proxyDomain.Trim)
            End If

            Return currentProxy

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    'return web proxy based on the autoproxy url and URL to test on when direct URL and URL that hosts PAC file (Automatic for one way or another) are given
    Public Shared Function GetAutoProxy(ByVal autoProxyURL As String, ByVal bypassOnLocal As Boolean, ByVal URL As String) As System.Net.IWebProxy

        'for safegaurd
        ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
        ' Here the caller supplies the destination URL that the PAC script is evaluated for, so
        ' the chosen proxy matches that host.
        Dim currentProxy As New WebProxy(GetAutoProxyAddress(URL, autoProxyURL), bypassOnLocal)

        Return currentProxy

    End Function


    ''' <summary>
    ''' Return the web proxy based on the autoproxy url and proxy credentials request.
    ''' Use GetAutoProxy(ByVal autoProxyURL As String, ByVal bypassOnLocal As Boolean, ByVal URL As String) if you dont need to override the global proxy credentials.
    ''' </summary>
    ''' <param name="autoProxyURL"></param>
    ''' <param name="proxyUsername"></param>
    ''' <param name="proxyPassword"></param>
    ''' <param name="bypassOnLocal"></param>
    ''' <param name="URL"></param>
    ''' <returns></returns>
    ''' <remarks>Override the global proxy credentials</remarks>
    Public Shared Function GetAutoProxy(ByVal autoProxyURL As String, ByVal proxyUsername As String, ByVal proxyPassword As String, ByVal bypassOnLocal As Boolean, ByVal URL As String) As System.Net.IWebProxy

        'for safegaurd
        ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
        Dim proxyDomain As String = String.Empty
        ' There is no Try here, so exceptions from GetAutoProxyAddress reach the caller directly.
        Dim currentProxy As New WebProxy(GetAutoProxyAddress(URL, autoProxyURL), bypassOnLocal)

        If proxyUsername.Split("\").Length = 2 Then
            proxyDomain = proxyUsername.Split("\").GetValue(0)
            proxyUsername = proxyUsername.Split("\").GetValue(1)
        End If

        If proxyDomain Is Nothing Then
            currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim)
        Else
            currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim, proxyDomain.Trim)
        End If

        Return currentProxy
    End Function

    'gets project via a specific proxy server
    Public Shared Function GetCustomProxy(ByVal proxyAddress As String, ByVal proxyUsername As String, ByVal proxyPassword As String, ByVal bypassOnLocal As Boolean) As System.Net.IWebProxy

        'for safeguard
        ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
        Dim currentProxy As WebProxy = Nothing
        Dim proxyDomain As String = String.Empty

        ' proxyAddress is passed to WebProxy as given, so it must already be host:port or a URI.
        ' No trailing-slash trimming is done here.
        currentProxy = New WebProxy(proxyAddress, bypassOnLocal)

        ' Split and Trim need non-null strings, so pass empty strings for proxyUsername and
        ' proxyPassword when there are no credentials.
        If proxyUsername.Split("\").Length = 2 Then
            proxyDomain = proxyUsername.Split("\").GetValue(0)
            proxyUsername = proxyUsername.Split("\").GetValue(1)
        End If

        If proxyDomain Is Nothing Then
            currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim)
        Else
            currentProxy.Credentials = New NetworkCredential(proxyUsername.Trim, proxyPassword.Trim, proxyDomain.Trim)
        End If

        Return currentProxy

    End Function

    ''' <summary>
    ''' Builds the proxy without credentials; the caller may set them on the result.
    ''' </summary>
    Public Shared Function GetCustomProxy(ByVal proxyAddress As String, ByVal bypassOnLocal As Boolean) As System.Net.IWebProxy

        'for safeguard
        ServicePointManager.Expect100Continue = IsExpect100ContinueEnabled("0")
        Dim currentProxy As WebProxy = Nothing
        currentProxy = New WebProxy(proxyAddress, bypassOnLocal)

        Return currentProxy

    End Function

    'is the system wide proxy enabled
    Public Shared Function IsIEAutoProxySettingEnabled() As Boolean

        Dim autoConfigURL As String
        ' Reads the current user's Internet Settings key. The key is closed before the result is
        ' decided.
        Dim ieProxySettings As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\windows\\CurrentVersion\\Internet Settings")

        autoConfigURL = ieProxySettings.GetValue("AutoConfigURL", "")
        ieProxySettings.Close()
        ' Any non-empty AutoConfigURL counts as enabled; the URL itself is not checked.
        If String.IsNullOrEmpty(autoConfigURL) Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Shared Function IsIEProxySettingEnabled() As Boolean

        Dim proxyEnabled As String
        Dim ieProxySettings As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\windows\\CurrentVersion\\Internet Settings")

        ' ProxyEnable is normally a DWORD. It is converted to text here and compared numerically
        ' below, so 1 gives True, and 0, a missing value or any other number gives False.
        proxyEnabled = ieProxySettings.GetValue("ProxyEnable", "0")
        ieProxySettings.Close()

        If proxyEnabled = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    'get project from the current settings in ElvaRia Library
    Public Shared Function GetCredentialsFromRegistry() As NetworkCredential
        Dim userDomain As String = ""
        Dim userName As String = ""

        Dim userPassword As String = ""
        Dim renvoVel As RegistryKey = Nothing

        Try
            CheckLibraryRegistryKeys()
            renvoVel = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
            userName = renvoVel.GetValue("proxyUserName", "")

            userPassword = renvoVel.GetValue("proxyPassword", "")

            If Not renvoVel.GetValue("ProxyUser") Is Nothing AndAlso renvoVel.GetValue("ProxyUser").length > 0 Then
                userName = SimpleDecrypt(renvoVel.GetValue("ProxyUser", "")).Trim()
            End If
            If Not renvoVel.GetValue("ProxyPass") Is Nothing AndAlso renvoVel.GetValue("ProxyPass").length > 0 Then
                userPassword = SimpleDecrypt(renvoVel.GetValue("ProxyPass", "")).Trim()
            End If

            If userName.Split("\").Length = 2 Then
                userDomain = userName.Split("\").GetValue(0)
                userName = userName.Split("\").GetValue(1)
            End If

            If userDomain Is Nothing Then
                Return New NetworkCredential(userName.Trim, userPassword.Trim)

            Else
                Return New NetworkCredential(userName.Trim, userPassword.Trim, userDomain.Trim)

            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Check if "proxyExpect100Continue" value in the Registry is set to enabled. If not found, return the default value.
    ''' </summary>
    ''' <param name="defaultValue"></param>
    ''' <returns></returns>
    Public Shared Function IsExpect100ContinueEnabled(defaultValue As Boolean) As Boolean
        ' Any failure, including a missing key or a value that cannot convert to Boolean, returns
        ' defaultValue. Callers in this class pass "0", which converts to False.
        Dim renvoVel As RegistryKey = Nothing
        Try
            renvoVel = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")

            Dim defaultVal As String = "0" 'You can change default as well by passing in the value
            If (defaultValue = False) Then
                defaultVal = "0"
            Else
                defaultVal = "1"
            End If

            ' The stored value is converted to Boolean: "0" gives False, and "1" or any other
            ' non-zero number gives True. Text such as "yes" throws and falls to the Catch.
            Dim proxyExpect100Continue As Boolean = renvoVel.GetValue("proxyExpect100Continue", defaultVal)
            If (proxyExpect100Continue = False) Or (proxyExpect100Continue.Equals(String.Empty) Or proxyExpect100Continue.Equals("0")) Then
                Return False
            End If

            Return True
        Catch ex As System.Exception
            Return defaultValue
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Gets the proxy authorisation header scheme for Basic authorisation over port 80.
    ''' Currently ElvaRia only uses the "Basic" scheme for for proxy authorisation.
    ''' </summary>
    ''' <returns>Empty string if no credentials. Returns an authorisation scheme string like "Basic &lt;base64 credentials&gt;"</returns>
    Public Shared Function GetProxyAuthorisationHeader() As String


        Dim proxyUserName As String = ""
        Dim proxyPassword As String = ""
        Dim renvoVel As RegistryKey = Nothing
        
        Try
            CheckLibraryRegistryKeys()
            renvoVel = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
            proxyUserName = renvoVel.GetValue("proxyUserName", "")
            proxyPassword = renvoVel.GetValue("proxyPassword", "")
            ' Here an encrypted value replaces the plain one whenever it is present, even if it is
            ' zero-length.
            If Not renvoVel.GetValue("ProxyUser") Is Nothing Then
                proxyUserName = SimpleDecrypt(renvoVel.GetValue("ProxyUser", "")).Trim()
            End If
            If Not renvoVel.GetValue("ProxyPass") Is Nothing Then
                proxyPassword = SimpleDecrypt(renvoVel.GetValue("ProxyPass", "")).Trim()
            End If
            ' A header is built only when the user name read, plain or encrypted, is not empty.
            If proxyUserName = "" Then
                Return ""
            End If
            ' The name is encoded whole, with no domain split, and ASCII encoding turns non-ASCII
            ' characters into "?". For example, user "u" and password "p" give "u:p", bytes 75 3A
            ' 70, and the header "Basic dTpw".
            Return "Basic " & Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(proxyUserName & ":" & proxyPassword))

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
        End Try

    End Function

    'get the proxy type
    Public Shared Function GetRenvoVelProxyType() As ProxyType

        Dim proxyFlag As String = String.Empty
        Dim renvoVel As RegistryKey = Nothing

        Try
            ' There is no key check here: a missing Library key makes GetValue throw, and the
            ' exception is rethrown. The value is assigned to a String first, so a DWORD 1 becomes
            ' "1" and still selects AutoProxy.
            renvoVel = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
            proxyFlag = renvoVel.GetValue("useAutoProxy", "0")
            If proxyFlag.Equals("1") Then
                Return ProxyType.AutoProxy
            Else
                Return ProxyType.ManualProxy
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If

            proxyFlag = Nothing
            renvoVel = Nothing
        End Try

    End Function

    'is there a proxy server set for ElvaRia Library
    Public Shared Function IsRenvoVelProxyEnabled() As Boolean

        Dim proxyFlag As String = String.Empty
        Dim renvoVel As RegistryKey = Nothing

        Try
            renvoVel = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
            ' SetRenvoVelProxySettings writes useProxyServer as a DWORD. Assigning it to a String
            ' turns 1 into "1", which the test below matches.
            proxyFlag = renvoVel.GetValue("useProxyServer", "0")
            If proxyFlag.Equals("1") Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If

            proxyFlag = Nothing
            renvoVel = Nothing
        End Try

    End Function

    'is there a proxy set for ElvaRia 24-7
    Public Shared Function Is247ProxyEnabled() As Boolean

        Dim proxyFlag As String = String.Empty
        Dim c247 As RegistryKey = Nothing

        Try
            ' Performs the same test against the 24-7 key; nothing in this class writes
            ' useProxyServer there.
            c247 = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia 24-7")
            proxyFlag = c247.GetValue("useProxyServer", "0")

            If proxyFlag.Equals("1") Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not c247 Is Nothing Then
                c247.Close()
            End If

            proxyFlag = Nothing
            c247 = Nothing
        End Try

    End Function

    'set the proxy settings for ElvaRia Library
    Public Shared Sub SetRenvoVelProxySettings(ByVal proxyAddress As String, ByVal proxyPort As String, ByVal proxyUsername As String, ByVal proxyPassword As String, ByVal bypassOnLocal As Boolean)

        Dim userDomain As String = String.Empty

        Dim renvoVel As RegistryKey = Nothing
        Try
            ' Opens the key writable, which needs write rights to HKLM. If the key is missing,
            ' OpenSubKey returns Nothing and the first SetValue throws.
            renvoVel = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)
            ' The Integer is stored as a DWORD, which the flag readers convert back to "1".
            renvoVel.SetValue("useProxyServer", 1)
            renvoVel.SetValue("proxyAddress", proxyAddress.Trim)
            renvoVel.SetValue("proxyPort", proxyPort.Trim)
            ' Credentials are written only in encrypted binary form, and the plain proxyUserName
            ' and proxyPassword values are left as they were. Readers prefer the encrypted values.
            renvoVel.SetValue("ProxyUser", SimpleEncrypt(proxyUsername.Trim))
            renvoVel.SetValue("ProxyPass", SimpleEncrypt(proxyPassword.Trim))

        Catch ex As Exception
            Throw ex
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
            renvoVel = Nothing
        End Try

    End Sub


    'disable the proxy for ElvaRia Library - reset proxy record whilte setting the proxy flag to zero
    Public Shared Sub DisableRenvoVelProxySettings(ByVal proxyAddress As String, ByVal proxyPort As String, ByVal proxyUsername As String, ByVal proxyPassword As String, ByVal bypassOnLocal As Boolean)

        Dim renvoVel As RegistryKey = Nothing
        Try
            renvoVel = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)
            ' Only the flag is cleared, and the address, port and credentials stay stored.
            ' GetRenvoVelProxy does not read this flag, so callers check IsRenvoVelProxyEnabled
            ' themselves.
            renvoVel.SetValue("useProxyServer", 0)

        Catch ex As Exception
            Throw ex
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
            renvoVel = Nothing
        End Try

    End Sub

    'decrypt string from registry
    Private Shared Function SimpleDecrypt(ByVal str As Byte()) As String

        Dim encrypt As New Encryption
        ' The decrypted bytes are read as ASCII, and every NUL character is dropped wherever it
        ' sits. For example, the bytes for "ab" followed by two zero bytes give "ab".
        Dim decrypted As Byte() = encrypt.DecryptString(str)
        Dim chars As Char() = System.Text.Encoding.ASCII.GetString(decrypted).ToCharArray()

        Dim newstr As String = String.Empty
        For i As Integer = 0 To chars.Length - 1
            If Not (chars(i) = Chr(0)) Then
                newstr = newstr & chars(i).ToString
            End If
        Next

        Return newstr
    End Function

    'crypt string for registry
    Private Shared Function SimpleEncrypt(ByVal str As String) As Byte()
        Dim encrypt As New Encryption
        ' ASCII encoding maps each non-ASCII character to "?", so such characters do not survive a
        ' store and read-back.
        Dim encrypted As Byte() = encrypt.EncryptString(System.Text.Encoding.ASCII.GetBytes(str))
        Return encrypted
    End Function

    'check registry settings exist in the first place
    Private Shared Sub CheckLibraryRegistryKeys()

        ' OpenSubKey returns Nothing for a missing key. The NullReferenceException that follows is
        ' caught below and reported with the same prefix as a missing value.
        Dim renvoVel As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
        Try
            If renvoVel.GetValue("proxyAddress") Is Nothing Then
                Throw New Exception("The proxy server address registry key is missing, please re-apply the proxy settings in ElvaRia Publisher")
            End If
            If renvoVel.GetValue("proxyPort") Is Nothing Then
                Throw New Exception("The proxy port registry key is missing, please re-apply the proxy settings in ElvaRia Publisher")
            End If
        Catch ex As System.Exception
            ' Every failure, including the two specific ones above, is rethrown as a new Exception
            ' whose message is this prefix plus the inner message. The original exception is not
            ' attached.
            Throw New Exception("Cannot access ElvaRia Publisher proxy registry keys : " & ex.Message.ToString)
        Finally
            If Not renvoVel Is Nothing Then
                renvoVel.Close()
            End If
        End Try

    End Sub

    'check registry settings exist in the first place
    Private Shared Sub Check247RegistryKeys()

        ' Mirrors CheckLibraryRegistryKeys for the 24-7 key, with its own message text.
        Dim obletra As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia 24-7")
        Try
            If obletra.GetValue("proxyAddress") Is Nothing Then
                Throw New Exception("The proxy server address registry key is missing, please re-apply the proxy settings in ElvaRia 24-7")
            End If
            If obletra.GetValue("proxyPort") Is Nothing Then
                Throw New Exception("The proxy port registry key is missing, please re-apply the proxy settings in ElvaRia 24-7")
            End If
        Catch ex As System.Exception
            Throw New Exception("Cannot access ElvaRia 24-7 proxy registry keys : " & ex.Message.ToString)
        Finally
            If Not obletra Is Nothing Then
                obletra.Close()
            End If
        End Try

    End Sub

    'Dont actually implement this - takes too much time - for fun though
    Private Shared Sub Log(ByVal msg As String)
       
    End Sub

End Class
