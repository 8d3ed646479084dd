' Reads configuration values from the local machine registry for the rest of the program. The
' string and integer getters share two helpers that open the library key read-only and swallow
' every exception. When the key or value is absent, callers get an empty string or 0 rather than
' an error. The Boolean flags are derived from those raw values. The local cache flag reads a
' different key, has its own default, and logs failures instead of hiding them.
Imports Microsoft.Win32

Friend Class CVOptionReader

    Private Const LIBRARY_KEY_NAME As String = "Software\\ElvaRia\\ElvaRia Library"

    Public Shared Function GetProxyUsername() As String
        Return GetLibraryStringValue("ProxyUsername")
    End Function

    Public Shared Function GetProxyIP() As String
        Return GetLibraryStringValue("ProxyIP")
    End Function

    Public Shared Function GetProxyPassword() As String
        Return GetLibraryStringValue("ProxyPassword")
    End Function

    ''' <summary>
    ''' The value is stored as a string, and only the exact integer 1 turns logging on. An empty,
    ''' missing or non-numeric value leaves flagInt at 0 (TryParse writes 0 on failure), and a value
    ''' such as "2" also yields False.
    ''' </summary>
    Public Shared Function DetailedRequestLogEnabled() As Boolean
        Dim flagInt As Integer = 0

        Dim strValue As String = GetLibraryStringValue("DetailedRequestLog")
        If Not String.IsNullOrEmpty(strValue) Then
            Integer.TryParse(strValue, flagInt)
        End If

        Return flagInt = 1
    End Function

    ''' <summary>
    ''' Any positive integer counts as support. A missing value, an unreadable key or non-integer
    ''' data all give 0 from the helper, and so False.
    ''' </summary>
    Public Shared Function LibrarySupportAudio() As Boolean
        Return GetLibraryIntegerValue("supportAudio") > 0
    End Function

    Public Shared Function LibrarySupportImageCollection() As Boolean
        Return GetLibraryIntegerValue("supportImageCollections") > 0
    End Function

    ''' <summary>
    ''' The application setting acts as a master switch: when it is off, the registry is not read at
    ''' all.
    ''' </summary>
    Public Shared Function LibrarySupportLearningObject() As Boolean
        If Not ElvaRia.Settings.Default.EnableLearningObject Then
            Return False
        End If

        Return GetLibraryIntegerValue("supportLearningObjects") > 0
    End Function

    Public Shared Function LibrarySupportPodcast() As Boolean
        Return GetLibraryIntegerValue("supportPodcasts") > 0
    End Function

    ''' <summary>
    ''' Returns the raw integer rather than a Boolean, so callers decide how values other than 0 and
    ''' 1 are treated.
    ''' </summary>
    Public Shared Function LibraryAllowBinaryDataRemoval() As Integer
        Return GetLibraryIntegerValue("RemoveBinaryData")
    End Function

    ''' <summary>
    ''' A stored value that Convert.ToInt32 cannot handle throws before the assignment, so the
    ''' default 1 survives and the failure is logged.
    ''' </summary>
    Public Shared Function LocalCacheEnabledFlag() As Integer
        Dim flag As Integer = 1 ' default local cache to enabled, older versions do not have this flag

        Try
            Using key As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
                If key IsNot Nothing Then
                    Dim value As Object = key.GetValue("LocalCacheEnabled")
                    If value IsNot Nothing Then
                        flag = Convert.ToInt32(value)
                    End If
                End If
            End Using

        Catch ex As Exception
            ServerLog.Log(ex, "Failed to read the local cache enable status from the registry")
        End Try

        Return flag
    End Function

    Protected Shared Function GetLibraryStringValue(ByVal valueName As String) As String
        Try
            ' OpenSubKey opens the key read-only. A missing key or a failure here
            ' falls through to String.Empty.
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(LIBRARY_KEY_NAME, False)
                ' The second argument of GetValue is returned when the value name is absent; CStr
                ' turns numeric registry data such as a DWORD 1 into "1".
                Return CStr(key.GetValue(valueName, String.Empty))
            End Using
        Catch
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Follows the same pattern as the string helper. A missing key leaves key as Nothing, the
    ''' GetValue call throws, and the Catch leads to 0. String data that is not numeric also fails
    ''' CInt and yields 0.
    ''' </summary>
    Protected Shared Function GetLibraryIntegerValue(ByVal valueName As String) As Integer
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(LIBRARY_KEY_NAME, False)
                Return CInt(key.GetValue(valueName, 0))
            End Using
        Catch
        End Try

        Return 0
    End Function
End Class
