' Keeps proxy settings as values under one key in the local machine registry hive and turns them
' into IWebProxy objects for outgoing web requests. Three proxy sources are offered: a manually
' entered host and port with stored credentials, an address that WinHTTP resolves from an
' automatic configuration script, and the process default proxy from WebRequest.DefaultWebProxy.
' Most setters create or open the key, write one value and close it in a Finally block. Getters
' open the key read-only and fall back to defaults when the key or value is absent. The proxy
' builders read their inputs through these getters, so settings must be saved first or the
' builders throw or use defaults.
Imports Microsoft.Win32
Imports System.Net
Imports System.Text

Public Class ZalroNexObjectEx
    ''' <summary>
    ''' Every per-machine value in this class is read from and written to this one path under
    ''' HKEY_LOCAL_MACHINE, so readers and writers must share the constant.
    ''' </summary>
    Private Const LIBRARY_REGISTRY_KEY_NAME As String = "SOFTWARE\" & "\ElvaRia\" & "\ElvaRia Library"
    ''' <summary>
    ''' Destination address that the automatic configuration script is evaluated against when the
    ''' caller passes no destination URL.
    ''' </summary>
    Private Const DEFAULT_AUTO_PROXY_SITE_ADDRESS As String = "http://www.elvaria.com.au/"

    Sub New()
        ' ServicePointManager is static, so building any instance changes Expect100Continue for
        ' every later request in the process, not only for this object.
        System.Net.ServicePointManager.Expect100Continue = ZalroNexObject.IsExpect100ContinueEnabled("0")
    End Sub

    ''' <summary>
    ''' Stores the auto-proxy choice as 1 or 0; CreateSubKey creates the key when it is missing, so
    ''' the caller needs write rights on the local machine hive, and a denial surfaces as the
    ''' rethrown exception.
    ''' </summary>
    Public Sub SetAutoConfiguredProxyEnabledStatus(ByVal blEnabled As Boolean)
        Dim iFlagValue As Integer = 0
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry and save the select option
            lpRegKey = Registry.LocalMachine.CreateSubKey(LIBRARY_REGISTRY_KEY_NAME)
            If lpRegKey IsNot Nothing Then
                If (blEnabled) Then
                    iFlagValue = 1
                Else
                    iFlagValue = 0
                End If
                ' An Integer passed to SetValue is stored as a DWORD, which
                ' IsAutoConfiguratedProxyEnabled reads back with CInt.
                lpRegKey.SetValue("useAutoProxy", iFlagValue)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the key handle even when SetValue throws.
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Any positive stored value counts as enabled: 1 gives True, while 0, a missing value or a
    ''' missing key all give False through the default of 0.
    ''' </summary>
    Public Function IsAutoConfiguratedProxyEnabled() As Boolean
        Dim blResult As Boolean = False
        Dim iFlagValue As Integer = 0
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive
            lpRegKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, False)
            If lpRegKey IsNot Nothing Then
                ' The default of 0 covers a missing value; a stored string that is not numeric
                ' makes CInt throw, and the exception is rethrown.
                iFlagValue = CInt(lpRegKey.GetValue("useAutoProxy", 0))
            End If
            If iFlagValue > 0 Then
                blResult = True
            End If

            Return blResult
        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The path is stored as given, with no validation; an empty string is accepted here but
    ''' rejected later by the four-argument GetAutoConfiguratedProxy.
    ''' </summary>
    Public Sub SetAutoConfiguredScriptFilePath(ByVal lpStrAutoConfigScriptPath As String)
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry and save the proxy address
            lpRegKey = Registry.LocalMachine.CreateSubKey(LIBRARY_REGISTRY_KEY_NAME)
            If lpRegKey IsNot Nothing Then
                lpRegKey.SetValue("autoProxyAddress", lpStrAutoConfigScriptPath)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the key is missing and String.Empty when only the value is missing; the
    ''' proxy builder rejects both.
    ''' </summary>
    Public Function GetAutoConfiguredScriptFilePath() As String
        Dim strAutoscriptFilePath As String = Nothing
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive
            lpRegKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, False)
            If lpRegKey IsNot Nothing Then
                strAutoscriptFilePath = CStr(lpRegKey.GetValue("autoProxyAddress", String.Empty))
            End If
            Return strAutoscriptFilePath
        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Function

    Public Function GetAutoConfiguratedProxy() As IWebProxy
        ' The typed Nothing selects the single-string overload, which then substitutes the default
        ' destination address.
        Return GetAutoConfiguratedProxy(CStr(Nothing))
    End Function

    ''' <summary>
    ''' Gathers the bypass flag, script path and credentials from the registry and hands them to the
    ''' four-argument overload; credentials are Nothing when the key does not exist.
    ''' </summary>
    Public Function GetAutoConfiguratedProxy(ByVal lpStrAutoProxyDomainUrl As String) As IWebProxy
        Dim blByPassOnLocal As Boolean = True
        Dim strAutoScriptPath As String = Nothing
        Dim lpNetworkCredential As NetworkCredential = Nothing

        blByPassOnLocal = IsProxyBypassOnLocal()
        strAutoScriptPath = GetAutoConfiguredScriptFilePath()
        lpNetworkCredential = GetLibraryNetworkCredentials()

        Return GetAutoConfiguratedProxy(strAutoScriptPath, blByPassOnLocal, lpStrAutoProxyDomainUrl, lpNetworkCredential)
    End Function

    Public Function GetAutoConfiguratedProxy(ByVal autoConfigScriptPath As String, _
                                             ByVal byPassOnLocal As Boolean, _
                                             ByVal autoProxyDomainUrl As String, _
                                             ByVal credential As NetworkCredential) As IWebProxy

        ' Rejecting a missing script here stops the WinHTTP session from being opened with no
        ' script to evaluate.
        If autoConfigScriptPath Is Nothing OrElse _
           autoConfigScriptPath.Length = 0 Then
            Throw New ArgumentException("No auto configure script is provided.")
        End If

        If autoProxyDomainUrl Is Nothing OrElse _
            autoProxyDomainUrl.Length = 0 Then
            ' An empty or missing destination falls back to the class default, so script
            ' evaluation always has an address to resolve.
            autoProxyDomainUrl = DEFAULT_AUTO_PROXY_SITE_ADDRESS
        End If


        ' The proxy address is the string WinHTTP resolved for the destination, so a resolution
        ' failure throws before any WebProxy exists.
        Dim lpWebProxy As IWebProxy = New WebProxy(GetAutoConfigScriptGeneratedUrl(autoProxyDomainUrl, autoConfigScriptPath), byPassOnLocal)

        ' Credentials are assigned only when present, leaving the WebProxy's own default in place
        ' otherwise.
        If credential IsNot Nothing Then
            lpWebProxy.Credentials = credential
        End If

        Return lpWebProxy
    End Function

    ''' <summary>
    ''' Opens a WinHTTP session, asks it to resolve the proxy for DestinationUrl using the script at
    ''' PacURI, and returns the proxy string from the filled WINHTTP_PROXY_INFO. Failures are logged
    ''' and rethrown, and the session handle is closed in every case.
    ''' </summary>
    Private Function GetAutoConfigScriptGeneratedUrl(ByVal DestinationUrl As String, ByVal PacURI As String) As String
        Dim blResult As Boolean = False
        Dim lpProxyInfo As Win32Api.WINHTTP_PROXY_INFO
        Dim lpHttpOption As Win32Api.WINHTTP_AUTOPROXY_OPTIONS

        ' The session handle opened here is released in the Finally block whether resolution
        ' succeeds or fails.
        Dim HInternet As IntPtr = Win32Api.WinHttpOpen("User", 0, System.IntPtr.Zero, System.IntPtr.Zero, 0)
        lpHttpOption = New Win32Api.WINHTTP_AUTOPROXY_OPTIONS

        ' Setup the options flags
        lpHttpOption.dwFlags = 2
        ' Setup the auto detect flags
        lpHttpOption.dwAutoDetectFlags = 3
        ' Setup the pac uri
        lpHttpOption.lpszAutoConfigUrl = PacURI
        lpProxyInfo = New Win32Api.WINHTTP_PROXY_INFO

        Try
            ' lpProxyInfo is filled by the native call only when it returns True.
            blResult = Win32Api.WinHttpGetProxyForUrl(HInternet, DestinationUrl, lpHttpOption, lpProxyInfo)
            If blResult = False Then
                'We fail to find a proxy url
                Dim lpErrorCode As Integer = System.Runtime.InteropServices.Marshal.GetLastWin32Error()
                ' The message combines the text from WinHttpErrors.GetErrorMessage with the
                ' numeric code, so both reach the event log and the caller.
                Dim strErrorMsg As String = String.Format("Unable to get proxy url from automatic script configuration. {0} (error code: {1})", WinHttpErrors.GetErrorMessage(lpErrorCode), lpErrorCode)
                Throw New Exception(strErrorMsg)
            End If

        Catch ex As Exception
            ' Lookup failures are written to the application event log under the source
            ' "ZalroNex" and then raised to the caller.
            EventLog.WriteEntry("ZalroNex", ex.Message)
            ' A bare Throw keeps the original stack trace of the exception that was logged.
            Throw

        Finally
            Win32Api.WinHttpCloseHandle(HInternet)
        End Try

        ' Reached only after a successful lookup; the proxy string is returned exactly as WinHTTP
        ' filled it in.
        Return lpProxyInfo.lpszProxy
    End Function


    ''' <summary>
    ''' Writes useProxyServer as 1 or 0; IsLibraryProxyEnabled reads the same value back.
    ''' </summary>
    Public Sub SetLibraryProxyEnableStatus(ByVal blEnabled As Boolean)
        Dim iFlagValue As Integer = 0
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry and save the select option
            lpRegKey = Registry.LocalMachine.CreateSubKey(LIBRARY_REGISTRY_KEY_NAME)
            If lpRegKey IsNot Nothing Then
                If (blEnabled) Then
                    iFlagValue = 1
                Else
                    iFlagValue = 0
                End If
                lpRegKey.SetValue("useProxyServer", iFlagValue)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads useProxyServer through ToString and TryParse, so a DWORD 1 and a string "1" both give
    ''' True, while a missing key, a missing value or unparsable text such as "abc" gives False.
    ''' </summary>
    Public Function IsLibraryProxyEnabled() As Boolean
        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive
            Using lpRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, False)
                If lpRegKey IsNot Nothing Then
                    Dim iFlagValue As Integer = 0

                    Dim lpVal As Object = lpRegKey.GetValue("useProxyServer")
                    If lpVal IsNot Nothing AndAlso Int32.TryParse(lpVal.ToString(), iFlagValue) Then
                        Return iFlagValue > 0
                    End If
                End If
            End Using

            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the manual proxy from "host:port" plus stored credentials; GetLibraryProxyAddress
    ''' throws when the host or port is blank, so both must be saved before this is called.
    ''' </summary>
    Public Function GetLibraryProxy() As IWebProxy
        Dim blByPassOnLocal As Boolean = True
        Dim strProxyAddress As String = Nothing
        Dim lpWebProxy As IWebProxy = Nothing

        Try
            blByPassOnLocal = IsProxyBypassOnLocal()
            strProxyAddress = GetLibraryProxyAddress()

            lpWebProxy = New WebProxy(strProxyAddress, blByPassOnLocal)
            ' Credentials are assigned without a check and are Nothing when the registry key is
            ' missing.
            lpWebProxy.Credentials = GetLibraryNetworkCredentials()

            Return lpWebProxy

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The host is stored untrimmed; trimming and removal of a trailing separator happen when
    ''' GetLibraryProxyHost reads it.
    ''' </summary>
    Public Sub SetLibraryProxyHost(ByVal lpStrProxyHost As String)
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry and save the proxy address
            lpRegKey = Registry.LocalMachine.CreateSubKey(LIBRARY_REGISTRY_KEY_NAME)
            If lpRegKey IsNot Nothing Then
                lpRegKey.SetValue("proxyAddress", lpStrProxyHost)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed host with one trailing "/" and then one trailing "\" removed. For
    ''' example, "proxy.local/" becomes "proxy.local", "proxy\/" becomes "proxy", and "proxy//"
    ''' keeps one slash as "proxy/".
    ''' </summary>
    Public Function GetLibraryProxyHost() As String
        Dim lpStrProxyHost As String = String.Empty
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive
            lpRegKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, False)
            If lpRegKey IsNot Nothing Then
                lpStrProxyHost = CStr(lpRegKey.GetValue("proxyAddress", String.Empty)).Trim

                'cleanup the ending "/" or "\"
                If lpStrProxyHost.Length <> 0 Then
                    If lpStrProxyHost.EndsWith("/") Then
                        ' EndsWith has confirmed that the last character is the separator, so
                        ' LastIndexOf points at that final character.
                        lpStrProxyHost = lpStrProxyHost.Remove(lpStrProxyHost.LastIndexOf("/"), 1)
                    End If

                    If lpStrProxyHost.EndsWith("\") Then
                        lpStrProxyHost = lpStrProxyHost.Remove(lpStrProxyHost.LastIndexOf("\"), 1)
                    End If
                End If
            End If
            Return lpStrProxyHost
        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The port is kept as a string with no numeric check; whatever is stored is later joined after
    ''' a colon.
    ''' </summary>
    Public Sub SetLibraryProxyPort(ByVal lpStrProxyPort As String)
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry and save the proxy port
            lpRegKey = Registry.LocalMachine.CreateSubKey(LIBRARY_REGISTRY_KEY_NAME)
            If lpRegKey IsNot Nothing Then
                lpRegKey.SetValue("proxyPort", lpStrProxyPort)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed port, or String.Empty when the key or value is missing, which
    ''' GetLibraryProxyAddress treats as an error.
    ''' </summary>
    Public Function GetLibraryProxyPort() As String
        Dim lpStrProxyPort As String = String.Empty
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive
            lpRegKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, False)
            If lpRegKey IsNot Nothing Then
                lpStrProxyPort = CStr(lpRegKey.GetValue("proxyPort", String.Empty)).Trim
            End If
            Return lpStrProxyPort
        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Joins host and port as "host:port": a host of "proxy" and a port of "3128" give
    ''' "proxy:3128". A blank host or port throws, and the messages tell the user to apply the
    ''' settings again.
    ''' </summary>
    Private Function GetLibraryProxyAddress() As String
        Dim strProxyHost As String = String.Empty
        Dim strProxyPort As String = String.Empty
        Dim strProxyAddress As String = String.Empty

        Try
            strProxyHost = GetLibraryProxyHost()
            If strProxyHost.Length = 0 Then
                Throw New Exception("The proxy server address registry key is missing, please re-apply the proxy settings in ElvaRia Publisher")
            End If

            strProxyPort = GetLibraryProxyPort()
            If strProxyPort.Length = 0 Then
                Throw New Exception("The proxy port registry key is missing, please re-apply the proxy settings in ElvaRia Publisher")
            End If

            strProxyAddress = String.Format("{0}:{1}", strProxyHost, strProxyPort)
            Return strProxyAddress

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Decrypts the binary ProxyUser and ProxyPass values. When no user name comes out, it falls
    ''' back to the plain-text proxyUserName and proxyPassword values, then builds a
    ''' NetworkCredential. It returns Nothing only when the key is missing.
    ''' </summary>
    Private Function GetLibraryNetworkCredentials() As NetworkCredential
        Dim lpStrProxyUserName As String = String.Empty
        Dim lpStrProxyPassword As String = String.Empty
        Dim lpProxyUserByteArray() As Byte = Nothing
        Dim lpProxyPasswordByteArray() As Byte = Nothing
        Dim lpStrUserNameArray() As String = Nothing
        Dim lpRegKey As RegistryKey = Nothing
        Dim lpNetworkCredential As NetworkCredential = Nothing

        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive
            lpRegKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, False)
            If lpRegKey IsNot Nothing Then
                ' DirectCast needs the value to be stored as binary; a value of any other registry
                ' type raises InvalidCastException, which is rethrown.
                lpProxyUserByteArray = DirectCast(lpRegKey.GetValue("ProxyUser"), Byte())
                If lpProxyUserByteArray IsNot Nothing Then
                    lpStrProxyUserName = SimpleDecrypt(lpProxyUserByteArray)
                End If

                lpProxyPasswordByteArray = DirectCast(lpRegKey.GetValue("ProxyPass"), Byte())
                If lpProxyPasswordByteArray IsNot Nothing Then
                    lpStrProxyPassword = SimpleDecrypt(lpProxyPasswordByteArray)
                End If

                'Fall back to the old version legacy proxy user registry values
                If lpStrProxyUserName.Length = 0 Then
                    lpStrProxyUserName = CStr(lpRegKey.GetValue("proxyUserName", String.Empty))
                    lpStrProxyPassword = CStr(lpRegKey.GetValue("proxyPassword", String.Empty))
                End If

                lpNetworkCredential = GetNetworkCredential(lpStrProxyUserName, lpStrProxyPassword)
            End If
            Return lpNetworkCredential

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Function

    Private Function GetLibraryProxyAuthorisationHeader() As String
        Dim strProxyAuthorisationBase64 As String = String.Empty
        Dim strProxyAuthorisationHeader As String = String.Empty
        Dim lpNetworkCredential As NetworkCredential = Nothing

        Try
            lpNetworkCredential = GetLibraryNetworkCredentials()
            ' The credential object is dereferenced directly, so the registry key must exist for
            ' this to succeed.
            strProxyAuthorisationBase64 = Convert.ToBase64String(Encoding.ASCII.GetBytes(String.Format("{0}:{1}", lpNetworkCredential.UserName, lpNetworkCredential.Password)))
            strProxyAuthorisationHeader = String.Format("Basic {0}", strProxyAuthorisationBase64)

            Return strProxyAuthorisationHeader
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes the whole manual configuration at once: it enables useProxyServer, saves the trimmed
    ''' address and port, and saves the trimmed user name and password encrypted. OpenSubKey does
    ''' not create the key, so nothing is written when the key is missing, and a Nothing argument
    ''' throws at Trim.
    ''' </summary>
    Private Sub SetRenvoVelProxySettings(ByVal lpStrProxyAddress As String, _
                                                 ByVal lpStrProxyPort As String, _
                                                 ByVal lpStrProxyUsername As String, _
                                                 ByVal lpStrProxyPassword As String, _
                                                 ByVal blByPassOnLocal As Boolean)
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive and save the select option
            lpRegKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, True)
            If lpRegKey IsNot Nothing Then
                lpRegKey.SetValue("useProxyServer", 1)

                'save the proxy address
                lpRegKey.SetValue("proxyAddress", lpStrProxyAddress.Trim)

                'save the port
                lpRegKey.SetValue("proxyPort", lpStrProxyPort.Trim)

                'save the username with encryption
                lpRegKey.SetValue("ProxyUser", SimpleEncrypt(lpStrProxyUsername.Trim))

                'save the password with encryption
                lpRegKey.SetValue("ProxyPass", SimpleEncrypt(lpStrProxyPassword.Trim))

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears only useProxyServer; host, port and credentials stay stored, so turning the flag back
    ''' on restores the earlier manual proxy.
    ''' </summary>
    Private Sub DisableRenvoVelProxySettings(ByVal lpStrProxyAddress As String, _
                                                     ByVal lpStrProxyPort As String, _
                                                     ByVal lpStrProxyUsername As String, _
                                                     ByVal lpStrProxyPassword As String, _
                                                     ByVal blByPassOnLocal As Boolean)
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive and save the select option
            lpRegKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME, True)
            If lpRegKey IsNot Nothing Then
                lpRegKey.SetValue("useProxyServer", 0)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the process-wide default proxy as WebRequest.DefaultWebProxy supplies it, with no
    ''' registry lookup.
    ''' </summary>
    Public Function GetInternetExplorerProxy() As IWebProxy
        Return WebRequest.DefaultWebProxy
    End Function

    Public Function GetInternetExplorerProxy(ByVal lpStrProxyUsername As String, _
                                             ByVal lpStrProxyPassword As String, _
                                             ByVal blBypassOnLocal As Boolean) As IWebProxy

        Dim lpProxy As IWebProxy = Nothing

        Try
            'The default proxy object does not have any credential
            lpProxy = GetInternetExplorerProxy()
            If lpProxy IsNot Nothing Then

                ' GetNetworkCredential trims both strings, so a Nothing user name or password
                ' throws here.
                lpProxy.Credentials = GetNetworkCredential(lpStrProxyUsername, lpStrProxyPassword)
            End If
            Return lpProxy

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Check whether IE has an auto script proxy or not
    Public Function IsIEAutoProxySettingEnabled() As Boolean
        ' True when the current user's Internet Settings key holds a non-empty AutoConfigURL. Any
        ' error returns False instead of throwing, unlike the local machine readers in this class.
        Dim blResult As Boolean = False
        Dim strProxyScriptPath As String = String.Empty
        Dim lpRegKey As RegistryKey = Nothing

        Try
            lpRegKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\" & "\Microsoft\" & "\windows\" & "\CurrentVersion\" & "\Internet Settings", False)
            If lpRegKey IsNot Nothing Then
                strProxyScriptPath = CStr(lpRegKey.GetValue("AutoConfigURL", String.Empty))
                If strProxyScriptPath.Length > 0 Then
                    blResult = True
                End If
            End If

            Return blResult
        Catch ex As Exception
            Return False
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads ProxyEnable from the current user's Internet Settings and treats any positive number
    ''' as enabled; a missing value, unparsable text or any exception gives False.
    ''' </summary>
    Public Function IsIEProxySettingEnabled() As Boolean
        Try
            'open registry key from the HKEY_CURRENT_USER hive
            Using lpRegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\" & "\Microsoft\" & "\windows\" & "\CurrentVersion\" & "\Internet Settings", False)
                If lpRegKey IsNot Nothing Then
                    Dim iFlagValue As Integer = 0

                    Dim lpVal As Object = lpRegKey.GetValue("ProxyEnable")
                    If lpVal IsNot Nothing AndAlso Int32.TryParse(lpVal.ToString(), iFlagValue) Then
                        Return iFlagValue > 0
                    End If
                End If
            End Using

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A WebProxy built with no address sends requests directly, which gives callers a way to
    ''' bypass every proxy.
    ''' </summary>
    Public Function GetEmptyProxy() As IWebProxy
        Dim lpWebProxy As New WebProxy
        Return lpWebProxy
    End Function

    ''' <summary>
    ''' Take in a username string in either DOMAIN\USER or USER form and
    ''' convert them to a network credential object.
    ''' </summary>
    Private Function GetNetworkCredential(ByVal lpStrUserName As String, _
                                          ByVal lpStrPassword As String) As NetworkCredential
        Dim lpStrDomainName As String = String.Empty
        Dim lpStrParsedArray() As String = Nothing
        Dim lpNetworkCredential As NetworkCredential = Nothing

        Try
            ' Trim is called on both arguments, so Nothing for either one throws and is rethrown.
            lpStrUserName = lpStrUserName.Trim
            lpStrPassword = lpStrPassword.Trim

            lpStrParsedArray = lpStrUserName.Split("\"c)
            If lpStrParsedArray.Length = 2 Then
                lpStrDomainName = lpStrParsedArray(0).Trim
                lpStrUserName = lpStrParsedArray(1).Trim
            End If

            If lpStrDomainName.Length > 0 Then
                lpNetworkCredential = New NetworkCredential(lpStrUserName, lpStrPassword, lpStrDomainName)
            Else
                lpNetworkCredential = New NetworkCredential(lpStrUserName, lpStrPassword)
            End If

            Return lpNetworkCredential
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores the bypass-on-local choice as 1 or 0, which IsProxyBypassOnLocal reads back.
    ''' </summary>
    Public Sub SetProxyBypassOnLocalStatus(ByVal blBypassOnLocal As Boolean)
        Dim iFlagValue As Integer = 0
        Dim lpRegKey As RegistryKey = Nothing

        Try
            'open registry and save the select option
            lpRegKey = Registry.LocalMachine.CreateSubKey(LIBRARY_REGISTRY_KEY_NAME)
            If lpRegKey IsNot Nothing Then
                If (blBypassOnLocal) Then
                    iFlagValue = 1
                Else
                    iFlagValue = 0
                End If
                lpRegKey.SetValue("ProxyBypassOnLocal", iFlagValue)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If lpRegKey IsNot Nothing Then
                lpRegKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Defaults to True when the key or value is missing or cannot be parsed; only a parsed value
    ''' of 0 or less gives False.
    ''' </summary>
    Public Function IsProxyBypassOnLocal() As Boolean
        Try
            'open registry key from the HKEY_LOCAL_MACHINE hive
            Using lpRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(LIBRARY_REGISTRY_KEY_NAME)
                If lpRegKey IsNot Nothing Then
                    Dim iFlagValue As Integer = 0

                    ' CStr turns a stored DWORD 1 into "1", which TryParse reads as 1 and so
                    ' returns True.
                    Dim lpVal As String = CStr(lpRegKey.GetValue("ProxyBypassOnLocal"))
                    If lpVal IsNot Nothing AndAlso Int32.TryParse(lpVal.ToString(), iFlagValue) Then
                        Return iFlagValue > 0
                    End If
                End If

            End Using

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Decrypts the bytes with Encryption.DecryptString, decodes them as ASCII, drops every null
    ''' character and trims the rest. Decrypted text "ab", null, "c", null comes out as "abc".
    ''' </summary>
    Private Function SimpleDecrypt(ByVal lpSrcByte() As Byte) As String
        Dim iPosition As Integer = 0
        Dim lpDestByte() As Byte = Nothing
        Dim lpDestCharArr() As Char = Nothing
        Dim lpsbResult As StringBuilder = Nothing
        Dim strResult As String = String.Empty
        Dim lpEncrypt As Encryption = Nothing

        Try
            lpEncrypt = New Encryption()

            lpDestByte = lpEncrypt.DecryptString(lpSrcByte)
            lpDestCharArr = Encoding.ASCII.GetString(lpDestByte).ToCharArray()

            'The Encoding.ASCII.GetString does not recognise the null between the username and password
            'We have to read through the character array and skip the null characters.
            iPosition = 0
            lpsbResult = New StringBuilder
            ' The loop copies every character except nulls, so an input with only null characters
            ' gives String.Empty.
            While iPosition < lpDestCharArr.Length
                If lpDestCharArr(iPosition) <> ControlChars.NullChar Then
                    lpsbResult.Append(lpDestCharArr(iPosition).ToString())
                End If
                iPosition += 1
            End While
            strResult = lpsbResult.ToString()

            If strResult Is Nothing Then
                Return String.Empty
            Else
                Return strResult.Trim()
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Encodes the string as ASCII before encrypting it, so any non-ASCII character becomes "?" and
    ''' does not survive a round trip through SimpleDecrypt.
    ''' </summary>
    Private Function SimpleEncrypt(ByVal lpSrcStr As String) As Byte()
        Dim lpDestByte() As Byte = Nothing
        Dim lpEncrypt As Encryption = Nothing

        Try
            lpEncrypt = New Encryption()
            ' Encrypt the input string. The function returns a Byte() array.
            lpDestByte = lpEncrypt.EncryptString(Encoding.ASCII.GetBytes(lpSrcStr))
            Return lpDestByte

        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
