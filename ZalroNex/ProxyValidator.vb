Imports System.Net


''' <summary>
''' Checks whether DefaultTestSite can be reached and reports the outcome only through events,
''' never by a return value. Run catches its own failures, so callers must handle ProcessAborted
''' to learn why a check failed.
''' </summary>
Public Class ProxyValidator
    Implements IDisposable


#Region " Disposable Support "

    ' To detect redundant calls.
    Private disposedValue As Boolean

    ' IDisposable Overridable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Nothing.
        End If

        ' Mark this instance as disposed.
        Me.disposedValue = True
    End Sub

#End Region

#Region " IDisposable Members "

    ' IDisposable 
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "Private Constants"
    Private Const MAX_READ_BUFFER_SIZE As Integer = 1024 * 1024 ' Maximum of 1 MB buffer size
#End Region

#Region "Private Shared fields"
    ''' <summary>
    ''' Shared by every instance. Changing it while another validator is running affects that
    ''' run's remaining requests as well.
    ''' </summary>
    Private Shared _DefaultTestSite As String
    ''' <summary>
    ''' Used only when DefaultTestSite is not already an absolute URI.
    ''' </summary>
    Private Shared _DefaultUriScheme As String
#End Region

#Region "Public Shared properites"


    Public Shared Property DefaultTestSite() As [String]
        Get
            Return _DefaultTestSite
        End Get
        Set(value As [String])
            _DefaultTestSite = value
        End Set
    End Property

    Public Shared Property DefaultUriScheme() As [String]
        Get
            Return _DefaultUriScheme
        End Get
        Set(value As [String])
            _DefaultUriScheme = value
        End Set
    End Property
#End Region

#Region "Public Events"

    ' Events
    Public Event ProcessStarted As EventHandler
    ''' <summary>
    ''' A ProcessCompleted handler that throws is caught in Run, so ProcessAborted can follow
    ''' ProcessCompleted for the same run.
    ''' </summary>
    Public Event ProcessCompleted As EventHandler
    ''' <summary>
    ''' ConnectionStatus in the arguments is 0 when no HTTP response was received, for example
    ''' on a timeout, a name lookup failure or a bad URI.
    ''' </summary>
    Public Event ProcessAborted As EventHandler(Of ProxyEventArgs)
#End Region

#Region "Public Fields"
    ''' <summary>
    ''' Tested only when UseLibraryProxy is False. Nothing means the request is made without a
    ''' proxy.
    ''' </summary>
    Private _PredefinedProxy As IWebProxy
    Private _UseLibraryProxy As Boolean
    ' Connection timeout in milliseconds
    Private _ConnectionTimeout As Integer
#End Region

#Region "Public Properties"
    Public Property PredefinedProxy() As IWebProxy
        Get
            Return _PredefinedProxy
        End Get
        Set(value As IWebProxy)
            _PredefinedProxy = value
        End Set
    End Property

    Public Property UseLibraryProxy() As Boolean
        Get
            Return _UseLibraryProxy
        End Get
        Set(value As Boolean)
            _UseLibraryProxy = value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to HttpWebRequest.Timeout. A negative value other than -1 makes that
    ''' setter throw, and the test then reports that message with status 0.
    ''' </summary>
    Public Property ConnectionTimeout() As Integer
        Get
            Return _ConnectionTimeout
        End Get
        Set(value As Integer)
            _ConnectionTimeout = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Shared constructor
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        DefaultTestSite = "http://www.elvaria.com.au/"
        DefaultUriScheme = Uri.UriSchemeHttp
    End Sub

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        PredefinedProxy = Nothing
        ' Defaults to the library or browser proxy path, so PredefinedProxy is ignored unless
        ' a caller sets this to False.
        UseLibraryProxy = True
        ConnectionTimeout = 5000 ' Default timeout is 5 seconds.
    End Sub

    Public Sub Run()
        ' Use ZalroNexObject.GetInternetExplorerProxy method to work around a redirection issue when creating the second web request instance
        ' e.g. For com.au domain of xyz company to redirect to com domain.

        Dim errorMessage As [String]
        Dim proxy As IWebProxy = Nothing
        errorMessage = Nothing
        ' Starts at 0, so an abort raised before any request finishes reports status 0.
        Dim statusCode As HttpStatusCode

        Try
            ' Raised inside the Try, so a handler that throws here ends the run with
            ' ProcessAborted.
            OnProcessStarted(EventArgs.Empty)

            If UseLibraryProxy Then
                Dim returnedStatusCode As HttpStatusCode

                ' Test proxy settings in the application local storage

                If ZalroNexObject.IsRenvoVelProxyEnabled() Then

                    ' The application requires proxy server to access the Internet

                    proxy = GetCurrentProxy()

                    Dim borrowedProxyResult As [String]
                    Dim ieProxyResult As [String]

                    ' Test the current existing proxy

                    borrowedProxyResult = TestConnectionWithProxy(proxy, statusCode)
                    ' Keeps the library proxy's status so it can be reported if the browser
                    ' proxy test below overwrites statusCode.
                    returnedStatusCode = statusCode

                    ' Both test functions return exactly "Success" when the status is 2xx. Any
                    ' other text is a failure message, and the literal must stay the same in
                    ' all three places.
                    If Not borrowedProxyResult.Equals("Success") Then

                        ' Use the current existing proxy settings by the Internet Explorer if
                        ' the supplied proxy settings fail to connect to the Internet.

                        If statusCode = HttpStatusCode.ProxyAuthenticationRequired Then

                            errorMessage = "The application cannot connect to the Internet using the supplied proxy " _
                                          + "server credentials."

                        Else
                            proxy = ZalroNexObject.GetInternetExplorerProxy()

                            ieProxyResult = TestConnectionWithProxy(proxy, statusCode)

                            If statusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                                ' The browser proxy's 407 is not reported. The status handed
                                ' to ProcessAborted stays the one from the library proxy test.
                                statusCode = returnedStatusCode

                                errorMessage = "The application cannot connect to the Internet using the supplied " _
                                              + "proxy settings. However, your current Internet Explorer proxy " _
                                              + "settings seems to be working provided valid proxy server credentials " _
                                              + "are supplied."

                            ElseIf ieProxyResult.Equals("Success") Then

                                errorMessage = "The application cannot connect to the Internet using " _
                                              + "the supplied proxy settings. However, your current Internet " _
                                              + "Explorer proxy settings allow you to connect to the Internet " _
                                              + "successfully."

                            Else
                                errorMessage = "The application cannot connect to the Internet using " _
                                        + "either the supplied proxy settings or the default Internet " _
                                        + "Explorer proxy settings. Please make sure the Internet connection " _
                                        + "is available and the proxy settings are valid."
                            End If

                        End If


                    End If

                Else

                    ' Test if the connection requires a proxy. This happens on certain Windows OS that
                    ' supports proxy setup in the Microsoft Windows.

                    Dim noProxyResult As [String] = TestConnectionWithoutProxy(statusCode)
                    ' Keeps the direct-connection status so it can be restored at the 407
                    ' branch below.
                    returnedStatusCode = statusCode

                    ' Check if the computer can connect to the Internet without setting up a proxy in the application
                    ' It may be needed to use the Internet Explorer proxy settings.

                    If Not noProxyResult.Equals("Success") Then

                        ' Find out the current Internet Explorer proxy settings
                        proxy = ZalroNexObject.GetInternetExplorerProxy()

                        ' Check if the current Internet Explorer proxy settings allow the existing 
                        ' application to access the Internet

                        Dim ieProxyResult As [String] = TestConnectionWithProxy(proxy, statusCode)

                        ' Success through the browser proxy still aborts the run, because no
                        ' proxy is configured within the application.
                        If ieProxyResult.Equals("Success") Then

                            errorMessage = "The application may require a proxy server to connect to " _
                                        + "the Internet. However, valid proxy settings are not set up " _
                                        + "within the application. You may refer to the current Internet Explorer " _
                                        + "proxy settings for details of your proxy server."

                        ElseIf statusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                            ' Reports the direct-connection status rather than the browser
                            ' proxy's 407.
                            statusCode = returnedStatusCode

                            errorMessage = "The application may require a proxy server to connect to the Internet. " _
                                              + "However, your current Internet Explorer proxy settings seems to " _
                                              + "be working provided valid proxy server credentials are supplied."

                        Else
                            errorMessage = "The application cannot connect to the Internet and no proxy " _
                                   + "settings are set up within the application. Moreover, the " _
                                   + "application cannot connect to the Internet with the current " _
                                   + "Internet Explorer proxy settings. Please make sure the " _
                                        + "Internet connection is available and/or the proxy settings " _
                                        + "are set up correctly if required."
                        End If

                    End If
                End If
            Else

                ' Test proxy setting at application start up

                proxy = PredefinedProxy

                Dim aupResult As [String] = TestConnectionWithProxy(proxy, statusCode)

                If Not aupResult.Equals("Success") Then
                    ' On this path the test's own failure text becomes the abort message
                    ' unchanged.
                    errorMessage = aupResult
                End If
            End If

            ' Every failure above becomes one WebException, so all failures reach handlers
            ' through the same Catch and ProcessAborted.
            If Not String.IsNullOrEmpty(errorMessage) Then
                Throw New WebException(errorMessage)
            End If

            OnProcessCompleted(EventArgs.Empty)

        Catch e As Exception
            Dim tmp As New ProxyEventArgs()
            tmp.Exception = e
            ' This is the last status code written by any test in this run, or 0 if none
            ' produced an HTTP response.
            tmp.ConnectionStatus = statusCode
            OnProcessAborted(tmp)
        End Try
    End Sub

#Region "Private Event Methods"
    Protected Overridable Sub OnProcessStarted(e As EventArgs)
        RaiseEvent ProcessStarted(Me, e)
    End Sub

    Protected Overridable Sub OnProcessCompleted(e As EventArgs)
        RaiseEvent ProcessCompleted(Me, e)
    End Sub

    Protected Overridable Sub OnProcessAborted(e As ProxyEventArgs)
        RaiseEvent ProcessAborted(Me, e)
    End Sub

#End Region


#Region "Private methods"
    ''' <summary>
    ''' A new ZalroNexObjectEx is created on every call. When the library proxy is enabled,
    ''' auto-configuration takes precedence over the library's manual proxy.
    ''' </summary>
    Private Function GetCurrentProxy() As IWebProxy
        Dim proxy As IWebProxy = Nothing
        Dim proxyObject As ZalroNexObjectEx = Nothing

        proxyObject = New ZalroNexObjectEx()

        If proxyObject.IsLibraryProxyEnabled() Then

            If proxyObject.IsAutoConfiguratedProxyEnabled() Then

                proxy = proxyObject.GetAutoConfiguratedProxy()

            Else

                proxy = proxyObject.GetLibraryProxy()
            End If
        Else

            proxy = proxyObject.GetEmptyProxy()
        End If

        Return proxy
    End Function

    Private Function GetRequestUri(address As String) As Uri
        Dim result As Boolean
        Dim uriResult As Uri = Nothing
        result = Uri.TryCreate(address, UriKind.Absolute, uriResult)

        If Not result Then
            address = String.Format("{0}://{1}", DefaultUriScheme, address)

            uriResult = New Uri(address)
        End If

        Return uriResult
    End Function

    ''' <summary>
    ''' Returns Nothing only when GetResponse succeeds. Otherwise it returns the error text, and
    ''' statusCode holds the response status, or 0 if no response arrived.
    ''' </summary>
    Private Function TestProxyConnection(proxy As IWebProxy, ByRef statusCode As HttpStatusCode) As [String]
        Dim errorMessage As [String]
        Dim request As HttpWebRequest = Nothing

        Dim requestUri As Uri = Nothing


        errorMessage = Nothing
        ' 0 is not a defined HttpStatusCode. It marks "no HTTP response" for the callers.
        statusCode = CType(0, HttpStatusCode)

        Try
            ' Create a webrequest object pointing to the test site.
            requestUri = GetRequestUri(DefaultTestSite)

            request = DirectCast(WebRequest.Create(requestUri), HttpWebRequest)

            request.Timeout = ConnectionTimeout

            ' Set a Proxy
            ' Only configure the proxy - Never set the credential cache for the application
            ' to pass the user's credential to the web proxy server. The user's credential
            ' for the web proxy server should automatically passed to the web proxy server
            ' remotely. Putting it in the credential cache will somehow take precedence to
            ' the NO-PROXY settings in the Internet Explorer if used Auto-Proxy for the IE.

            request.Proxy = proxy

            ' Fire off a request to the test site.
            request.KeepAlive = False

            Try
                ' Only the status line is needed. The body is never read, and Using releases
                ' the response.
                Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)

                    statusCode = response.StatusCode
                End Using
            Catch e As WebException

                ' Non-2xx replies arrive as a WebException that still carries the response, so
                ' the status is taken from there.
                If e.Response IsNot Nothing Then
                    Dim rsp As HttpWebResponse = DirectCast(e.Response, HttpWebResponse)

                    statusCode = rsp.StatusCode
                    rsp.Close()
                End If

                ' When an inner exception is present, its message is reported instead of the
                ' outer one.
                If e.InnerException IsNot Nothing Then
                    errorMessage = e.InnerException.Message
                Else
                    errorMessage = e.Message
                End If
            Catch e As Exception
                errorMessage = e.Message
            End Try
        Catch e As Exception
            ' Catches failures in building the request, such as an invalid URI or an
            ' out-of-range Timeout.
            errorMessage = e.Message
        End Try

        Return errorMessage
    End Function

    ''' <summary>
    ''' Maps the status from one request to "Success" or a failure message. The 0 check must
    ''' come first, because 0 is also below 200 and would otherwise get the generic text.
    ''' </summary>
    Private Function TestConnectionWithProxy(proxy As IWebProxy, ByRef statusCode As HttpStatusCode) As [String]
        Dim infoMessage As [String] = "Success"

        Try
            Dim errorMessage As [String] = TestProxyConnection(proxy, statusCode)

            ' Timeout occurs
            If statusCode = 0 Then

                infoMessage = errorMessage

            ElseIf statusCode = HttpStatusCode.BadGateway Then

                ' HTTP 502

                infoMessage = [String].Format("Fail to connect to {0}. Remote web service may not be available.", DefaultTestSite)

            ElseIf statusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                ' HTTP 407


                infoMessage = [String].Format( _
                                                         "Fail to connect to {0}. Proxy authentication is required.", _
                                                         DefaultTestSite)

            ElseIf statusCode < 200 OrElse statusCode >= 300 Then
                ' Successful HTTP response code are 200 - 299. Spec: http://www.ietf.org/rfc/rfc2616.txt
                infoMessage = [String].Format( _
                                                         "Fail to connect to {0}. The returned HTTP Status code is {1}.", _
                                                         DefaultTestSite, statusCode.ToString())

            End If
        Catch e As Exception
            infoMessage = e.Message
        End Try

        Return infoMessage
    End Function

    ''' <summary>
    ''' Same mapping as TestConnectionWithProxy, but the request is sent with no proxy. There is
    ''' no 407 branch, so a 407 gets the generic text here.
    ''' </summary>
    Private Function TestConnectionWithoutProxy(ByRef statusCode As HttpStatusCode) As [String]
        Dim infoMessage As [String] = "Success"

        Try
            Dim errorMessage As [String] = TestProxyConnection(Nothing, statusCode)

            ' Timeout occurs
            If statusCode = 0 Then

                infoMessage = errorMessage

            ElseIf statusCode = HttpStatusCode.BadGateway Then
                ' HTTP 502 - The server was acting as a gateway or proxy and received
                ' an invalid response from the upstream server while processing the request. 
                infoMessage = [String].Format( _
                            "Fail to connect to {0}. Remote web service may not be available.", _
                            DefaultTestSite)

            ElseIf statusCode < 200 OrElse statusCode >= 300 Then
                ' Successful HTTP response code are 200 - 299. Spec: http://www.ietf.org/rfc/rfc2616.txt

                infoMessage = [String].Format( _
                                  "Fail to connect to {0}. The returned HTTP Status code is {1}.", _
                                  DefaultTestSite, statusCode.ToString())
            End If
        Catch e As Exception
            infoMessage = e.Message
        End Try

        Return infoMessage
    End Function

#End Region

End Class

''' <summary>
''' Numbering starts at 1, so 0, the default of an unset field, is not a named member.
''' </summary>
Public Enum ProxyType
    ManualProxy = 1
    AutoProxy = 2
End Enum
