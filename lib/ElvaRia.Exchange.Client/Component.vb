Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Win32

Namespace ElvaRia.Exchange.Client.Component

    Public Class CvLogger
        Inherits FenviNor.Log.LoggerBase

        Public Sub New()
            DirectoryPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs\ElvaRia Exchange\")
            FilePrefix = "ExchangeClientLog"
        End Sub
    End Class

    ''' <summary>
    ''' The exchange client's log; a host may point its Logger at the host's own.
    ''' </summary>
    Public Class CvLog
        Inherits FenviNor.Log.LoggerManager(Of CvLogger)

        Shared Sub New()
            CategoryName = "Exchange Client"
        End Sub
    End Class

    ''' <summary>
    ''' The signed-in user's name kept for the next sign-in, under the exchange's registry key.
    ''' </summary>
    Public Class ExchangeRegistor
        Private Const EXCHANGE_KEY_NAME As String = "Software\ElvaRia\ElvaRia Exchange"
        Private Const USER_NAME_VALUE As String = "UserName"

        Public Shared Function GetUserNameFromRegistry() As String
            Try
                Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(EXCHANGE_KEY_NAME, False)
                    If regKey IsNot Nothing Then
                        Return CStr(regKey.GetValue(USER_NAME_VALUE, String.Empty))
                    End If
                End Using
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Failed to read the user name from the registry.")
            End Try
            Return String.Empty
        End Function

        Public Shared Sub SetUserNameInRegistry(ByVal userName As String)
            Try
                Using regKey As RegistryKey = Registry.CurrentUser.CreateSubKey(EXCHANGE_KEY_NAME)
                    regKey.SetValue(USER_NAME_VALUE, userName)
                End Using
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Failed to write the user name to the registry.")
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' What the sign-in page in the embedded browser hands back: the user agent it is asked with,
    ''' the response posted as a form (response_mode=form_post) and the keys of a result URL.
    ''' </summary>
    Public Class WebBrowserHelper
        Private Const URLMON_OPTION_USERAGENT As Integer = &H10000001

        <DllImport("urlmon.dll", CharSet:=CharSet.Ansi)>
        Private Shared Function UrlMkSetSessionOption(ByVal dwOption As Integer, ByVal pBuffer As String, ByVal dwBufferLength As Integer, ByVal dwReserved As Integer) As Integer
        End Function

        Public Shared Sub ChangeUserAgent(ByVal userAgent As String)
            Try
                UrlMkSetSessionOption(URLMON_OPTION_USERAGENT, userAgent, userAgent.Length, 0)
            Catch ex As DllNotFoundException
                CvLog.RecordMessage(ex, "The browser's user agent cannot be set on this system.")
            End Try
        End Sub

        ''' <summary>
        ''' The posted form as a URL: its action followed by its fields as a query string.
        ''' </summary>
        Public Shared Function GetResultUrl(ByVal document As HtmlDocument) As String
            If document.Forms.Count = 0 Then
                Return document.Url.ToString()
            End If
            Dim form As HtmlElement = document.Forms(0)
            Dim fields As New List(Of String)
            For Each input As HtmlElement In form.GetElementsByTagName("input")
                If Not String.IsNullOrEmpty(input.Name) Then
                    fields.Add(input.Name & "=" & Uri.EscapeDataString(If(input.GetAttribute("value"), String.Empty)))
                End If
            Next
            Return form.GetAttribute("action") & "?" & String.Join("&", fields)
        End Function

        ''' <summary>
        ''' The name/value pairs of the URL's query and fragment.
        ''' </summary>
        Public Shared Function GetKeys(ByVal url As String) As Dictionary(Of String, String)
            Dim keys As New Dictionary(Of String, String)
            Dim start As Integer = url.IndexOfAny(New Char() {"?"c, "#"c})
            If start < 0 Then
                Return keys
            End If
            For Each pair As String In url.Substring(start + 1).Split("&"c, "#"c, "?"c)
                Dim parts() As String = pair.Split(New Char() {"="c}, 2)
                If parts(0).Length > 0 Then
                    keys(parts(0)) = If(parts.Length > 1, System.Web.HttpUtility.UrlDecode(parts(1)), String.Empty)
                End If
            Next
            Return keys
        End Function
    End Class

End Namespace
