' Runs an OAuth sign-in inside an embedded WebBrowser and hands the result to the shared
' ExchangeServiceProvider authorization manager. On load the form sets the browser user agent,
' logs the Internet Explorer version and opens the authorize endpoint from
' GetOnlineOAuthBaseEndpoint. The Navigating and Navigated handlers both watch for the redirect
' URL and pass what they obtain to ProcessAuthorizationResponse. That method accepts either an
' authorization code or an access and refresh token pair. On success it sets DialogResult to OK
' and closes the form; otherwise the form stays open.
Imports System.Windows.Forms
Imports ElvaRia.Exchange.Client.Component
Imports ElvaRia.Library.Api.Client.Controllers
Imports ElvaRia.Library.Api.Client.Models.Authorization.Client

Public Class OnlineLoginForm

	''' <summary>
	''' With form_post the provider returns its parameters by posting a form to the redirect URL, so
	''' Navigating extracts the result from the current HTML document.
	''' </summary>
	Private Const RESPONSE_MODE As String = "form_post"
	''' <summary>
	''' Set only after a code is stored or a token pair is saved; Navigated checks it so a later
	''' redirect is not processed again while the form closes.
	''' </summary>
	Private _authCodeReceived As Boolean = False

	Private Sub OnlineLoginForm_Load(sender As Object, e As EventArgs) Handles Me.Load
		WebBrowserHelper.ChangeUserAgent("Trident/7.0; SLCC2; .NET CLR 2.0.50727; .NET CLR 3.5.30729; .NET CLR 3.0.30729; Media Center PC 6.0; InfoPath.3; .NET4.0C; .NET4.0E; GWX:MANAGED; EIE10;ENAUMSN; rv:11.0) like Gecko")
        FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, String.Format("The version of Internet Explorer installed: {0}", wbrOnlineLogin.Version), "{10AB9C3B-B69A-4A4A-86E5-25296EDCC32A}")

		' The AuthorizationClient.RedirectUrl placed here is the same prefix both browser handlers
		' test, so the two stay in step.
		wbrOnlineLogin.Url = New Uri(String.Format("{0}/oauth/authorize?client_id=YOUR_CLIENT_ID&scope=read+openid+offline_access&redirect_uri={1}&response_type=code+id_token&response_mode={2}",
			 GetOnlineOAuthBaseEndpoint(),
			 AuthorizationClient.RedirectUrl,
			 RESPONSE_MODE))
	End Sub

	Private Sub wbrOnlineLogin_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles wbrOnlineLogin.Navigating
		Dim redirectUrl As String = e.Url.ToString()

		If redirectUrl.StartsWith(AuthorizationClient.RedirectUrl) Then
			' Fires before the browser leaves for the redirect URL, while the page that submitted
			' the post is still loaded; GetResultUrl derives from that document the string that
			' ProcessAuthorizationResponse parses.
			Dim htmlDocument As HtmlDocument = CType(sender, WebBrowser).Document
			' A missing document only logs and returns; Navigated may still process the URL
			' itself.
			If htmlDocument Is Nothing Then
                FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, "No HTML document is loaded.", "{DF27BEE7-B654-4447-B0B0-DC8F78158062}")
				Return
			End If

			Dim resultUrl As String = WebBrowserHelper.GetResultUrl(htmlDocument)
			ProcessAuthorizationResponse(resultUrl)
		End If
	End Sub

	Private Sub wbrOnlineLogin_Navigated(sender As Object, e As WebBrowserNavigatedEventArgs) Handles wbrOnlineLogin.Navigated
		' Skips the fallback once a code or token pair has been accepted.
		If _authCodeReceived Then
			Return
		End If

		Dim strUrl As String = e.Url.ToString()

		' Covers responses carried in the redirect URL itself rather than in a posted form.
		If strUrl.StartsWith(AuthorizationClient.RedirectUrl) Then
			ProcessAuthorizationResponse(strUrl)
		End If
	End Sub

	Private Sub ProcessAuthorizationResponse(resultingUrl As String)
		' Don't remove Try-Catch
		Try
			Dim keyCollection As Dictionary(Of String, String) = WebBrowserHelper.GetKeys(resultingUrl)

			' A non-empty code takes priority: if the keys hold code=abc, abc is stored and no
			' token keys are examined; an empty code fails without falling back to tokens.
			If keyCollection.ContainsKey("code") Then
                Dim authorizationCode As String = keyCollection("code")

                If Not String.IsNullOrEmpty(authorizationCode) Then
                    ExchangeServiceProvider.Instance.AuthorizationManager.AuthorizationCode = authorizationCode
                    _authCodeReceived = True
                    DialogResult = DialogResult.OK
                    Me.Close()
                Else
                    FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, "The authorization code is empty.", "{BFC18FBC-4DAF-46A6-B60A-EAA425850564}")
                    MessageBox.Show(Me, "User authentication failed.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
			Else
				' Without a code both tokens are required; a URL holding only access_token still
				' fails because the refresh token stays empty.
				Dim strOAuthToken As String = String.Empty
				Dim strRefreshToken As String = String.Empty

				If keyCollection.ContainsKey("access_token") Then
                    strOAuthToken = keyCollection("access_token")
				End If

				If keyCollection.ContainsKey("refresh_token") Then
                    strRefreshToken = keyCollection("refresh_token")
				End If

				If Not String.IsNullOrEmpty(strOAuthToken) AndAlso Not String.IsNullOrEmpty(strRefreshToken) Then
					Dim cvAuth As CvTokenResponse = New CvTokenResponse()
					cvAuth.access_token = strOAuthToken
					cvAuth.refresh_token = strRefreshToken

                    ' If saving fails, nothing is logged or shown and the form remains open.
                    If ExchangeServiceProvider.Instance.AuthorizationManager.SaveAuthToken(cvAuth) Then
                        _authCodeReceived = True
                        DialogResult = DialogResult.OK
                        Me.Close()
                    End If
                Else
                    FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, "The access token or refresh token is empty.", "{487B455B-DD9D-4E58-A64D-6AED2D80B606}")
                    MessageBox.Show(Me, "User authentication failed.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
			End If
		Catch ex As Exception
            ' Any exception, including one from GetKeys, is logged and swallowed, so the dialog
            ' stays open rather than returning a result.
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "An error occurred while processing authorization response.", "{C68E1319-32E9-4212-A4DD-23A6BE15C036}")
		End Try
	End Sub

    Public Shared Function GetOnlineOAuthBaseEndpoint() As String
		Dim onlineUrl As String = My.Settings.OnlineUrlAU

		' Any country code other than 61, 44, 64 or 27 keeps the OnlineUrlAU default; the function
		' is Shared, so it needs no form instance.
		Select Case ElvaRia.Resources.CountryCode
			Case "61"
                onlineUrl = My.Settings.OnlineUrlAU
            Case "44"
                onlineUrl = My.Settings.OnlineUrlUK
            Case "64"
                onlineUrl = My.Settings.OnlineUrlNZ
            Case "27"
                onlineUrl = My.Settings.OnlineUrlZA
        End Select

        Return onlineUrl
	End Function
End Class
