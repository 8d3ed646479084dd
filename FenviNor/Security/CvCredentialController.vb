Imports System.Net
Imports Microsoft.Win32

Namespace Security

    ''' <summary>
    ''' The library's proxy login, kept under the library registry key as the encrypted binary
    ''' values ProxyUser and ProxyPass (the form the proxy settings read back). A user written
    ''' "domain\user" is split into domain and user name.
    ''' </summary>
    Public Class CvCredentialController
        Implements IDisposable

        Public Function GetLibraryPlainCredential() As NetworkCredential
            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(CvRegConstants.LIBRARY_KEY_NAME, False)
                If regKey Is Nothing Then
                    Return Nothing
                End If
                Using crypto As New CvCrypto()
                    Dim userBytes As Byte() = TryCast(regKey.GetValue(CvRegConstants.LIBRARY_PROXY_USER_NAME_2), Byte())
                    Dim passBytes As Byte() = TryCast(regKey.GetValue(CvRegConstants.LIBRARY_PROXY_PASSWORD_2), Byte())
                    Dim strUser As String = If(userBytes Is Nothing OrElse userBytes.Length = 0, String.Empty, crypto.DecryptString(userBytes))
                    Dim strPassword As String = If(passBytes Is Nothing OrElse passBytes.Length = 0, String.Empty, crypto.DecryptString(passBytes))
                    Dim parts As String() = strUser.Split(New Char() {"\"c}, 2)
                    If parts.Length = 2 Then
                        Return New NetworkCredential(parts(1), strPassword, parts(0))
                    End If
                    Return New NetworkCredential(strUser, strPassword)
                End Using
            End Using
        End Function

        Public Sub SetLibraryPlainCredential(ByVal userName As String, ByVal password As String)
            Using regKey As RegistryKey = Registry.LocalMachine.CreateSubKey(CvRegConstants.LIBRARY_KEY_NAME)
                Using crypto As New CvCrypto()
                    regKey.SetValue(CvRegConstants.LIBRARY_PROXY_USER_NAME_2, If(String.IsNullOrEmpty(userName), New Byte() {}, crypto.EncryptString(userName)), RegistryValueKind.Binary)
                    regKey.SetValue(CvRegConstants.LIBRARY_PROXY_PASSWORD_2, If(String.IsNullOrEmpty(password), New Byte() {}, crypto.EncryptString(password)), RegistryValueKind.Binary)
                End Using
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
