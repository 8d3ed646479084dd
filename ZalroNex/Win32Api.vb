Imports System.Runtime.InteropServices

''' <summary>
''' WinHTTP declarations (winhttp.dll, Windows only) for evaluating a proxy auto-config script.
''' </summary>
Public Class Win32Api

    Public Enum WinhttpAccessType
        WINHTTP_ACCESS_TYPE_DEFAULT_PROXY = 0
        WINHTTP_ACCESS_TYPE_NO_PROXY = 1
        WINHTTP_ACCESS_TYPE_NAMED_PROXY = 3
        WINHTTP_ACCESS_TYPE_AUTOMATIC_PROXY = 4
    End Enum

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure WINHTTP_AUTOPROXY_OPTIONS
        Public dwFlags As Integer
        Public dwAutoDetectFlags As Integer
        Public lpszAutoConfigUrl As String
        Public lpvReserved As IntPtr
        Public dwReserved As Integer
        Public fAutoLogonIfChallenged As Boolean
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure WINHTTP_PROXY_INFO
        Public dwAccessType As Integer
        Public lpszProxy As String
        Public lpszProxyBypass As String
    End Structure

    <DllImport("winhttp.dll", SetLastError:=True, CharSet:=CharSet.Unicode)> _
    Public Shared Function WinHttpOpen(ByVal pwszUserAgent As String, ByVal dwAccessType As Integer, ByVal pwszProxyName As IntPtr, ByVal pwszProxyBypass As IntPtr, ByVal dwFlags As Integer) As IntPtr
    End Function

    <DllImport("winhttp.dll", SetLastError:=True, CharSet:=CharSet.Unicode)> _
    Public Shared Function WinHttpGetProxyForUrl(ByVal hSession As IntPtr, ByVal lpcwszUrl As String, ByRef pAutoProxyOptions As WINHTTP_AUTOPROXY_OPTIONS, ByRef pProxyInfo As WINHTTP_PROXY_INFO) As Boolean
    End Function

    <DllImport("winhttp.dll", SetLastError:=True)> _
    Public Shared Function WinHttpCloseHandle(ByVal hInternet As IntPtr) As Boolean
    End Function

End Class
