' Looks up online video metadata for a link through a webplayer API client, and reads the
' machine's current proxy. GetOnlineVideo extracts a tracking code from the link, sets the proxy,
' and then queries the client. GetCurrentProxySettings can supply that proxy. Both methods log
' failures and return Nothing rather than throwing.
Imports System.Net
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Upload.Components
Imports FenviNor

Namespace Global.ElvaRia.Components.DVRUtility

Public Class OnlineUtility

    Public Shared Function GetOnlineVideo(ByVal homeLink As String, ByVal webplayerClient As IWebplayerApiClient, ByVal proxy As IWebProxy) As Video
        Dim result As Video = Nothing
        Try

            Dim trackingCode As String = Global.ElvaRia.OnlineLinkUtil.GetTrackingCode(homeLink)
            If Not String.IsNullOrEmpty(trackingCode) AndAlso webplayerClient IsNot Nothing Then
                ' Assigning WebRequest.DefaultWebProxy changes the default proxy for the whole
                ' process, not just this lookup.
                WebRequest.DefaultWebProxy = proxy
                result = webplayerClient.GetVideoMetadataByTrackingCode(trackingCode)
            Else
                Dim logMessage As String = Nothing
                ' The tracking code is tested first, so it is the reason logged when both the code
                ' and the client are missing.
                If String.IsNullOrEmpty(trackingCode) Then
                    logMessage = "Invalid tracking code."
                Else
                    logMessage = "Uable to get the Webplayer API service."
                End If
                GeneralLog.RecordMessage(Nothing, logMessage, "{D142B93B-CF26-4684-879D-043C6CC490E2}")
            End If

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{37823478-53B4-4753-8624-C88525484430}")
        End Try
        Return result
    End Function

    Public Shared Function GetCurrentProxySettings() As IWebProxy
        Dim result As IWebProxy = Nothing
        Try
            Using networkHelper As New CvNetEx
                result = networkHelper.GetCurrentProxy
            End Using
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{16D50F06-65AA-4831-BF70-2657A38FCE0E}")
        End Try

        Return result
    End Function

End Class

End Namespace
