' Fetches the proxy that a FenviNor network helper reports as current, and disposes the helper
' before returning that proxy.
Imports System
Imports System.Net

Imports FenviNor

Public Class CommonUtility

    Public Shared Function GetCurrentProxySettings() As IWebProxy
        Dim proxy As System.Net.IWebProxy = Nothing

        Using netEx As New FenviNor.CvNetEx()
            proxy = netEx.GetCurrentProxy
        End Using

        Return proxy
    End Function

End Class
