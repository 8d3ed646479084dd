' Tests outbound HTTP connectivity from a form by sending requests under several proxy setups and
' appending each outcome to resultTextBox. Button1 chooses a target: a licence-validation URL
' built from registry values, a URL typed by the user, or three fixed exchange hosts that testPost
' posts to. For the first two targets it tries the proxy from ZalroNexObject, then
' GetInternetExplorerProxy, then GetEmptyProxy, and advances ProgressBar1 toward its maximum of 3.
' Button2 runs only the ZalroNexObject proxy GET. GetLicenseKey and GetLicenseName read one
' registry subkey, show a message box when a value is missing, and return Nothing.
Imports System.Net
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Threading
Imports System.Runtime.InteropServices

Public Class ProxyTest

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "TestingButtonCode"

    ''' <summary>
    ''' Runs the full test sequence for the selected radio button. ProgressBar1 gets three
    ''' increments on each path: one after each exchange post, or at the two proxy-less stages and
    ''' at the end.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim url As String = ""

        Dim licenceName As String = ""
        Dim licenceKey As String = ""
        Dim licenceUrl As String
        licenceUrl = String.Format("http://www.elvaria.example/videolicence/validatevideolicence.php?ln={0}&lk={1}", licenceName, licenceKey)

        ProgressBar1.Value = 0
        ProgressBar1.Maximum = 3

        resultTextBox.Clear()
        ' The licence branch reads both registry values again. If either is missing, its message
        ' box appears and an empty segment goes into the URL, because String.Format renders
        ' Nothing as an empty string.
        If (licenceRadioBtn.Checked) Then
            licenceKey = GetLicenseKey()
            licenceName = GetLicenseName()
            licenceUrl = String.Format("http://www.elvaria.example/videolicence/validatevideolicence.php?ln={0}&lk={1}", licenceName, licenceKey)
            url = licenceUrl
            resultTextBox.Text &= "Licence Renewal Test" & Environment.NewLine
            resultTextBox.Text &= "License Name : " & licenceName & Environment.NewLine & Environment.NewLine
        ElseIf destinationURLRadioBtn.Checked Then
            url = destinationURLTextBox.Text
        Else
            'Post Request to Exchange Server Test.
            resultTextBox.Text = ""
            ' The exchange branch leaves through Exit Sub, so none of the GET stages below run for
            ' it. testPost disables and re-enables the buttons around each post.
            testPost("http://exchange-au.elvaria.example")
            ProgressBar1.Increment(1)
            ' DoEvents lets the form repaint the progress bar and the appended text between the
            ' blocking posts.
            Application.DoEvents()
            testPost("http://exchange-uk.elvaria.example")
            ProgressBar1.Increment(1)
            Application.DoEvents()
            testPost("http://exchange-nz.elvaria.example")
            ProgressBar1.Increment(1)
            Application.DoEvents()
            Exit Sub
        End If

        resultTextBox.Text &= "Testing ElvaRia Publisher Settings" & Environment.NewLine

        ' The ZalroNexObject proxy stage runs only when that proxy is enabled. Otherwise one line
        ' says so and control falls through to the GetInternetExplorerProxy and no-proxy stages.
        If ZalroNexObject.IsRenvoVelProxyEnabled() Then

            ' The auto-proxy branch only reports which proxy the script picks. The manual branch
            ' sends a request straight to the proxy address to see whether the proxy answers. Both
            ' branches then fall through to the proxied GET at the shared block below.
            If (ZalroNexObject.GetRenvoVelProxyType() = ProxyType.AutoProxy) Then
                resultTextBox.Text &= "Auto Proxy setting detected" & Environment.NewLine
                Dim theRegistryStore As RegistryKey
                theRegistryStore = Nothing

                Try
                    ' OpenSubKey returns Nothing for a missing subkey. GetValue on it then throws,
                    ' and the Catch below reports that as an auto-proxy failure. The address read
                    ' here is shown in autoProxyAddressTextBox and passed on to the ZalroNexObject
                    ' calls.
                    theRegistryStore = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
                    autoProxyAddressTextBox.Text = theRegistryStore.GetValue("autoProxyAddress", "")
                    ' The script is evaluated for the URL under test.
                    If (ZalroNexObject.GetAutoProxyAddress(url, autoProxyAddressTextBox.Text) Is Nothing) Then
                        resultTextBox.Text &= "Auto proxy script did not return a proxy  (" & autoProxyAddressTextBox.Text & ") :" & Environment.NewLine
                    Else
                        ' If GetAutoProxy returns Nothing, reading .Address throws, and the error
                        ' ends up in the Catch below instead of this line.
                        resultTextBox.Text &= "Using proxy : " & ZalroNexObject.GetAutoProxy(autoProxyAddressTextBox.Text, True).Address.ToString & " to connect to : " & url & Environment.NewLine
                    End If
                Catch ex As Exception
                    resultTextBox.Text &= "Auto Proxy test failed :" & ex.Message & Environment.NewLine
                Finally
                    ' The subkey is closed in Finally so it is released on both the success and
                    ' the exception path.
                    If Not theRegistryStore Is Nothing Then
                        theRegistryStore.Close()
                    End If
                End Try

            Else
                Dim theTestWebRequest As WebRequest
                Dim testResponse As WebResponse
                theTestWebRequest = Nothing
                testResponse = Nothing

                resultTextBox.Text &= "Manual Proxy setting detected" & Environment.NewLine
                Try
                    ' The request goes to the proxy's own address rather than to the target. Any
                    ' response means the proxy is reachable.
                    theTestWebRequest = WebRequest.Create(ZalroNexObject.GetRenvoVelProxyAddress(True))
                    testResponse = theTestWebRequest.GetResponse
                    resultTextBox.Text &= "Successfully contacted proxy server : " & ZalroNexObject.GetRenvoVelProxyAddress(True) & Environment.NewLine
                    resultTextBox.Text &= "Using proxy server to connect to target URL" & Environment.NewLine
                Catch ex As Exception
                    If TypeOf (ex) Is WebException Then
                        ' This matches the framework's exact English message text. A WebException
                        ' with any other message, such as a timeout or a 404, appends nothing, and
                        ' only non-web exceptions reach the Else branch.
                        If ex.Message = "The remote server returned an error: (407) Proxy Authentication Required." Then
                            resultTextBox.Text &= "Proxy Server contacted, but authentication failed : " & ZalroNexObject.GetRenvoVelProxyAddress(True) & Environment.NewLine
                        End If
                    Else
                        resultTextBox.Text &= "Could not contact Proxy Server : " & ZalroNexObject.GetRenvoVelProxyAddress(True) & Environment.NewLine
                        resultTextBox.Text &= ex.Message
                    End If
                End Try
                ' The response is closed and the request aborted in separate Try blocks, so a
                ' failure in one still lets the other run. These errors go to the console and not
                ' to the result box.
                Try
                    If testResponse IsNot Nothing Then testResponse.Close()
                Catch ex As System.Exception
                    System.Console.WriteLine(ex.ToString())
                End Try
                Try
                    If theTestWebRequest IsNot Nothing Then theTestWebRequest.Abort()
                Catch ex As System.Exception
                    System.Console.WriteLine(ex.ToString())
                End Try
            End If

            ' This is the shared proxied GET for both proxy types. It uses the proxy, registry
            ' credentials and Proxy-Authorization header from ZalroNexObject, just as Button2 and
            ' testPost do.
            Dim theProxyRequest As HttpWebRequest
            Dim theProxyResponse As WebResponse
            theProxyRequest = Nothing
            theProxyResponse = Nothing

            Try
                resultTextBox.Text &= "Using proxy server to connect to target URL" & Environment.NewLine
                theProxyRequest = CType(WebRequest.Create(url), HttpWebRequest)
                theProxyRequest.Method = "GET"
                theProxyRequest.Proxy = ZalroNexObject.GetRenvoVelProxy(True)
                theProxyRequest.Credentials = ZalroNexObject.GetCredentialsFromRegistry
                theProxyRequest.Headers("Proxy-Authorization") = ZalroNexObject.GetProxyAuthorisationHeader()

                theProxyResponse = theProxyRequest.GetResponse
                resultTextBox.Text &= "Target URL was successfully contacted, returned Content-type: " & theProxyResponse.ContentType & Environment.NewLine
            Catch ex As WebException
                ' Both branches append the same text, so every WebException is reported as a
                ' failure to reach the proxy, whatever its message.
                If ex.Message.Equals("The underlying connection was closed: Unable to connect to the remote server.") Then
                    resultTextBox.Text &= "Could not contact Proxy Server : " & ex.Message & Environment.NewLine
                Else
                    resultTextBox.Text &= "Could not contact Proxy Server : " & ex.Message & Environment.NewLine
                End If
            Catch ex As Exception
                resultTextBox.Text &= ex.Message & Environment.NewLine
            End Try
            Try
                If theProxyResponse IsNot Nothing Then theProxyResponse.Close()
            Catch ex As System.Exception
                System.Console.WriteLine(ex.ToString())
            End Try
            Try
                If theProxyRequest IsNot Nothing Then theProxyRequest.Abort()
            Catch ex As System.Exception
                System.Console.WriteLine(ex.ToString())
            End Try

        Else
            resultTextBox.Text &= "ElvaRia Publisher proxy settings are currently not enabled" & Environment.NewLine

        End If

        'create a get request

        resultTextBox.Text &= Environment.NewLine
        ProgressBar1.Increment(1)
        Dim theWebRequest As WebRequest
        Dim theHWR As HttpWebRequest
        Dim theResponse As WebResponse
        ' This outer Try catches anything that escapes the two inner stages, for example a failing
        ' cast or WebRequest.Create on an empty url. It writes that to the console only, and the
        ' final progress increment still runs.
        Try
            theWebRequest = Nothing
            theResponse = Nothing
            Try
                ' The plain WebRequest keeps the default timeout unless it is set. Here it is set
                ' to 20000 ms, so this stage gives up after 20 seconds.
                theWebRequest = WebRequest.Create(url)
                theWebRequest.Proxy = ZalroNexObject.GetInternetExplorerProxy
                theWebRequest.Timeout = 20000
                resultTextBox.Text &= "Testing Internet Explorer settings" & Environment.NewLine

                theResponse = theWebRequest.GetResponse
                resultTextBox.Text &= "Target URL was successfully contacted, returned Content-type: " & theResponse.ContentType & Environment.NewLine
            Catch ex As System.Exception
                resultTextBox.Text &= ex.Message & Environment.NewLine
            End Try
            Try
                If theResponse IsNot Nothing Then theResponse.Close()
            Catch ex As System.Exception
                System.Console.WriteLine(ex.ToString())
            End Try
            Try
                If theWebRequest IsNot Nothing Then theWebRequest.Abort()
            Catch ex As System.Exception
                System.Console.WriteLine(ex.ToString())
            End Try
            resultTextBox.Text &= Environment.NewLine
            ProgressBar1.Increment(1)

            theHWR = Nothing
            theResponse = Nothing
            Try

                ' This stage uses GetEmptyProxy and reports under the label no proxy. It sets no
                ' timeout, so the request's default applies.
                theHWR = CType(WebRequest.Create(url), HttpWebRequest)
                theHWR.Proxy = ZalroNexObject.GetEmptyProxy
                resultTextBox.Text &= "Testing no proxy" & Environment.NewLine

                theResponse = theHWR.GetResponse
                resultTextBox.Text &= "Target URL was successfully contacted, returned Content-type: " & theResponse.ContentType & Environment.NewLine
            Catch ex As System.Exception
                resultTextBox.Text &= ex.Message & Environment.NewLine
            End Try
            Try
                If theResponse IsNot Nothing Then theResponse.Close()
            Catch ex As System.Exception
                System.Console.WriteLine(ex.ToString())
            End Try
            Try
                If theHWR IsNot Nothing Then theHWR.Abort()
            Catch ex As System.Exception
                System.Console.WriteLine(ex.ToString())
            End Try

        Catch ex As System.Exception
            System.Console.WriteLine(ex.ToString())
        End Try
        ProgressBar1.Increment(1)
    End Sub

    ''' <summary>
    ''' Returns the License Key string from the registry subkey, or Nothing when it can't be read.
    ''' Nothing can come from a missing subkey, a missing value or an empty value, and the last two
    ''' also show a critical message box.
    ''' </summary>
    Public Function GetLicenseKey() As String
        Dim theKey As String = String.Empty

        Dim theRegistryStore As RegistryKey
        theRegistryStore = Nothing
        Try
            Try
                ' OpenSubKey gives Nothing for a missing subkey rather than throwing. So that case
                ' shows no message here, and is caught on the GetValue call below instead.
                theRegistryStore = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            Catch ex As Exception
                MsgBox("ElvaRia Publisher was unable to find the ElvaRia configuration information within the Windows system registry.", MsgBoxStyle.Critical, "ElvaRia")
                Return Nothing
            End Try

            Try
                ' A missing value comes back as Nothing. A non-string value can make CType throw,
                ' and the Catch then turns it into an empty string. A null subkey throws
                ' NullReferenceException, which is handled the same way.
                theKey = CType(theRegistryStore.GetValue("License Key"), String)
            Catch ex As Exception
                theKey = ""
            End Try

            ' In Visual Basic, Nothing compares equal to "", so a missing value and an empty value
            ' both take this message-box path.
            If (theKey = "") Then
                MsgBox("The installer was unable locate your ElvaRia Publisher licence key." + ControlChars.NewLine + ControlChars.NewLine + "Please ensure that a valid licence key has been entered into ElvaRia Publisher.", MsgBoxStyle.Critical, "ElvaRia")
                Return Nothing
            End If

            Return theKey
        Catch ex As Exception

            Return Nothing
        Finally

            ' The subkey is closed in Finally, so it is released on every return path above,
            ' including the early returns.
            If Not theRegistryStore Is Nothing Then
                theRegistryStore.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Works like GetLicenseKey but reads the School Name value, and its message boxes carry a
    ''' different caption.
    ''' </summary>
    Public Function GetLicenseName() As String
        Dim theSchool As String = String.Empty

        Dim theRegistryStore As RegistryKey
        theRegistryStore = Nothing
        Try

            Try
                theRegistryStore = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            Catch ex As Exception
                MsgBox("ElvaRia Publisher was unable to find the ElvaRia configuration information within the Windows system registry.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Return Nothing
            End Try

            Try
                theSchool = CType(theRegistryStore.GetValue("School Name"), String)

            Catch ex As Exception
                theSchool = String.Empty
            End Try

            If (theSchool = "") Then
                MsgBox("The installer was unable locate your ElvaRia licence name." + ControlChars.NewLine + ControlChars.NewLine + "Please ensure that a valid ElvaRia licence key has been entered into ElvaRia Publisher.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Return Nothing
            End If
            Return theSchool
        Catch ex As Exception

            Return Nothing
        Finally

            If Not theRegistryStore Is Nothing Then
                theRegistryStore.Close()
            End If
        End Try

    End Function

    Private Sub licenceRadioBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles licenceRadioBtn.CheckedChanged

    End Sub

    Private Sub ProxyTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Runs only the ZalroNexObject proxied GET, with both buttons disabled while it blocks. It
    ''' sets a 30000 ms timeout, which is longer than Button1's equivalent stage, where none is set.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Button2.Enabled = False
        Button1.Enabled = False
        resultTextBox.Clear()


        Dim url As String
        ' The licence URL is built before the radio button is checked. So both registry reads, and
        ' any message boxes they raise, happen on every click, even when the typed URL is used. A
        ' Nothing result adds nothing to the concatenation.
        Dim licenceUrl As String = "http://www.elvaria.example/videolicence/validatevideolicence.php?ln=" & GetLicenseName() & "&lk=" & GetLicenseKey()

        If licenceRadioBtn.Checked Then
            url = licenceUrl
            resultTextBox.Text &= "Licence Renewal Test" & Environment.NewLine
            ' This calls GetLicenseName again instead of reusing the value above. That is a second
            ' registry read and a possible second message box.
            resultTextBox.Text &= "License Name : " & GetLicenseName() & Environment.NewLine & Environment.NewLine
        Else
            url = destinationURLTextBox.Text
        End If

        Dim theHWR As HttpWebRequest
        Dim theResponse As WebResponse

        theHWR = Nothing
        theResponse = Nothing

        Try
            resultTextBox.Text &= "Using proxy server to connect to " & url & Environment.NewLine
            theHWR = CType(WebRequest.Create(url), HttpWebRequest)
            theHWR.Method = "GET"
            theHWR.Timeout = 30000
            theHWR.Proxy = ZalroNexObject.GetRenvoVelProxy(True)
            theHWR.Credentials = ZalroNexObject.GetCredentialsFromRegistry
            theHWR.Headers("Proxy-Authorization") = ZalroNexObject.GetProxyAuthorisationHeader()

            theResponse = theHWR.GetResponse
            resultTextBox.Text &= "Target URL was successfully contacted, returned Content-type: " & theResponse.ContentType & Environment.NewLine
        Catch ex As WebException
            If ex.Message.Equals("The underlying connection was closed: Unable to connect to the remote server.") Then
                resultTextBox.Text &= "Could not contact Proxy Server : " & ex.Message & Environment.NewLine
            Else
                resultTextBox.Text &= "Could not contact Proxy Server : " & ex.Message & Environment.NewLine
            End If
        Catch ex As Exception
            resultTextBox.Text &= ex.Message & Environment.NewLine
        End Try
        Try
            If theResponse IsNot Nothing Then theResponse.Close()
        Catch ex As System.Exception
            System.Console.WriteLine(ex.ToString())
        End Try
        Try
            If theHWR IsNot Nothing Then theHWR.Abort()
        Catch ex As System.Exception
            System.Console.WriteLine(ex.ToString())
        End Try
        ' The buttons are re-enabled only here, after both cleanup blocks. Every exception inside
        ' the request block is caught, so this line is always reached.
        Button2.Enabled = True
        Button1.Enabled = True
    End Sub

    ''' <summary>
    ''' Posts the four ASCII bytes TEST through the ZalroNexObject proxy and expects the body to be
    ''' exactly OK. It disables all three buttons while blocking, and its 10000 ms timeout applies
    ''' to the request.
    ''' </summary>
    Private Sub testPost(Optional ByVal targetURL As String = "http://exchange-au.elvaria.example")

        Button2.Enabled = False
        Button1.Enabled = False
        Button3.Enabled = False

        Dim theRequest As WebRequest = Nothing
        Dim theResponse As WebResponse = Nothing

        Try
            resultTextBox.Text &= "Using proxy server to connect to " & targetURL & Environment.NewLine
            theRequest = WebRequest.Create(targetURL)

            'Place the parameter in the request body. 
            Dim theResponseString As String
            theRequest.Method = "POST"
            theRequest.Timeout = 10000
            theRequest.Proxy = ZalroNexObject.GetRenvoVelProxy(True)
            theRequest.Credentials = ZalroNexObject.GetCredentialsFromRegistry
            theRequest.Headers("Proxy-Authorization") = ZalroNexObject.GetProxyAuthorisationHeader()

            Dim sentData() As Byte
            sentData = System.Text.Encoding.ASCII.GetBytes("TEST")
            ' The Visual Basic array bound 1000 gives 1001 elements, so at most 1001 bytes of the
            ' body are read.
            Dim recData(1000) As Byte

            ' ContentLength must be set before the request stream is opened. Here it is 4, the
            ' byte count of TEST.
            theRequest.ContentLength = sentData.Length
            theRequest.GetRequestStream.Write(sentData, 0, sentData.Length)
            theRequest.GetRequestStream.Flush()
            theRequest.GetRequestStream.Close()

            theResponse = theRequest.GetResponse()
            ' Reads until the body ends or the buffer is full. Only the bytes read are decoded.
            Dim responseStream As Stream = theResponse.GetResponseStream
            Dim totalRead As Integer = 0
            Dim bytesRead As Integer
            ' Stream.Read can return fewer bytes than asked for, so the loop keeps reading until
            ' it gets 0 or the buffer is full. For a body of OK, the first read gets 2 bytes and
            ' the second gets 0, so totalRead is 2 and the string decodes to OK.
            Do
                bytesRead = responseStream.Read(recData, totalRead, recData.Length - totalRead)
                totalRead += bytesRead
            Loop While bytesRead > 0 AndAlso totalRead < recData.Length
            theResponseString = System.Text.Encoding.ASCII.GetString(recData, 0, totalRead)
            ' The comparison is exact, so OK followed by a line break or spaces is reported as
            ' unexpected, with the text that came back shown.
            If (theResponseString = "OK") Then
                resultTextBox.Text &= "Target URL was successfully contacted, returned Content-type: " & theResponse.ContentType & Environment.NewLine
            Else
                resultTextBox.Text &= "Target URL was contacted but returned something not expected: " & theResponseString & Environment.NewLine
            End If
            theResponse.Close()

        Catch ex As WebException
            If ex.Message.Equals("The underlying connection was closed: Unable to connect to the remote server.") Then
                resultTextBox.Text &= "Could not contact Proxy Server : " & ex.Message & Environment.NewLine
            Else
                resultTextBox.Text &= "Could not contact Proxy Server : " & ex.Message & Environment.NewLine
            End If
        Catch ex As Exception
            resultTextBox.Text &= ex.Message & Environment.NewLine
        End Try

        Try
            If theResponse IsNot Nothing Then theResponse.Close()
        Catch ex As System.Exception
            System.Console.WriteLine(ex.ToString())
        End Try
        Try
            If theRequest IsNot Nothing Then theRequest.Abort()
        Catch ex As System.Exception
            System.Console.WriteLine(ex.ToString())
        End Try
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
        ' vbCrLf leaves a blank line between the reports when Button1 calls this for each of its
        ' three hosts.
        resultTextBox.Text &= vbCrLf


    End Sub


#End Region


End Class
