Imports System.Configuration
Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32

Namespace ElvaRia

    ''' <summary>
    ''' Product-wide values: the country the installation serves (its telephone code, as the
    ''' library stores it), the product web site and the pages on it. The site's address is the
    ''' appSettings value "LocalWebSite" of the program.
    ''' </summary>
    Public Class Resources
        Private Const LIBRARY_KEY_NAME As String = "Software\ElvaRia\ElvaRia Library"
        Private Const DEFAULT_COUNTRY_CODE As String = "61"

        ''' <summary>
        ''' "61" Australia, "44" United Kingdom, "64" New Zealand, "27" South Africa; "61" when unset.
        ''' </summary>
        Public Shared ReadOnly Property CountryCode As String
            Get
                Try
                    Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(LIBRARY_KEY_NAME, False)
                        Dim value = If(regKey Is Nothing, Nothing, regKey.GetValue("CountryCode"))
                        If value IsNot Nothing AndAlso Not String.IsNullOrEmpty(value.ToString()) Then
                            Return value.ToString()
                        End If
                    End Using
                Catch ex As Exception
                    Trace.WriteLine(ex.Message)
                End Try
                Return DEFAULT_COUNTRY_CODE
            End Get
        End Property

        Public Shared ReadOnly Property LocalWebSite As String
            Get
                Return If(ConfigurationManager.AppSettings("LocalWebSite"), "localhost")
            End Get
        End Property

        ''' <summary>
        ''' The page the exchange client opens on; appSettings "ExchangeLandingPage", else the
        ''' exchange page of the product site.
        ''' </summary>
        Public Shared ReadOnly Property ExchangeLandingPage As String
            Get
                Return If(ConfigurationManager.AppSettings("ExchangeLandingPage"), String.Format("http://{0}/exchange/", LocalWebSite))
            End Get
        End Property

        ''' <summary>
        ''' Sets the thread's cultures to the English of the installation's country, so dates and
        ''' numbers read and show as there; useUserOverride keeps the user's own changes to it.
        ''' </summary>
        Public Shared Sub InitializeCultureInfo(ByVal useUserOverride As Boolean)
            Dim cultureName As String
            Select Case CountryCode
                Case "44"
                    cultureName = "en-GB"
                Case "64"
                    cultureName = "en-NZ"
                Case "27"
                    cultureName = "en-ZA"
                Case Else
                    cultureName = "en-AU"
            End Select
            Dim culture As New CultureInfo(cultureName, useUserOverride)
            Thread.CurrentThread.CurrentCulture = culture
            Thread.CurrentThread.CurrentUICulture = culture
        End Sub
    End Class

    Public Class OnlineLinkUtil
        ''' <summary>
        ''' The tracking code of a video's online link (HomeURL): its last path segment; Nothing
        ''' when the link is empty.
        ''' </summary>
        Public Shared Function GetTrackingCode(ByVal homeLink As String) As String
            If String.IsNullOrWhiteSpace(homeLink) Then
                Return Nothing
            End If
            Dim path As String = homeLink.Split("?"c, "#"c)(0).TrimEnd("/"c)
            Dim code As String = path.Substring(path.LastIndexOf("/"c) + 1)
            Return If(code.Length > 0, code, Nothing)
        End Function

        ''' <summary>
        ''' The short link of a video on ElvaRia Online: appSettings "OnlineLinkBase" (else the
        ''' product site) followed by the tracking code, the last segment GetTrackingCode reads back.
        ''' </summary>
        Public Shared Function GetOnlineLink(ByVal trackingCode As String) As String
            Dim linkBase As String = If(ConfigurationManager.AppSettings("OnlineLinkBase"), String.Format("http://{0}/", Resources.LocalWebSite))
            Return linkBase.TrimEnd("/"c) & "/" & trackingCode
        End Function

        ''' <summary>The web dashboard of the local cache; appSettings "LocalCacheDashboardUrl", else the product site's local cache page.</summary>
        Public Shared Function GetLocalCacheOnlineDashboardUrl() As String
            Return If(ConfigurationManager.AppSettings("LocalCacheDashboardUrl"), String.Format("http://{0}/localcache/", Resources.LocalWebSite))
        End Function
    End Class

    Public Class RatingHelper
        ''' <summary>
        ''' The exchange's master rating for a publisher rating (CV_Videos.AudienceRatingID), from the
        ''' appSettings list "MasterRatingMap" ("publisherId=masterId;..."); 0 when it has none.
        ''' </summary>
        Public Shared Function MapPublisherRatingToMasterRating(ByVal publisherRatingId As Integer) As ULong
            For Each pair As String In If(ConfigurationManager.AppSettings("MasterRatingMap"), String.Empty).Split(";"c)
                Dim parts() As String = pair.Split("="c)
                Dim masterId As ULong
                If parts.Length = 2 AndAlso parts(0).Trim() = publisherRatingId.ToString() AndAlso ULong.TryParse(parts(1), masterId) Then
                    Return masterId
                End If
            Next
            Return 0
        End Function
    End Class

End Namespace
