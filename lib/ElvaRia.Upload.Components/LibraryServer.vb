Imports Microsoft.Win32
Imports FenviNor

Namespace ElvaRia.Upload.Components.Models
    <Flags()>
    Public Enum LibraryServiceHealthStatus As Integer
        None = 0
        BadFolderPermissionsBinaryDataPath = 1
        BadFolderPermissionsLocalCachePath = 2
        BadFolderPermissionsDatabaseFilePath = 4
        BadHomeServiceData = 8
        InternetConnectivityError = 16
        OnlineServiceEndPointError = 32
    End Enum
End Namespace

Namespace ElvaRia.Upload.Components.Controller.Configuration
    Public Class HomeCredential
        Public Property UserName As String
        Public Property Password As String
    End Class

    ''' <summary>
    ''' Keeps the Home account the library server is set to use where the online service reads it
    ''' (CvHomeUser: HKLM\SOFTWARE\ElvaRia\ElvaRia Home).
    ''' </summary>
    Public Class HomeConfigureManager
        Implements IDisposable

        Public Sub SaveCredential(ByVal credential As HomeCredential)
            Using key = Registry.LocalMachine.CreateSubKey(CvRegConstants.HOME_KEY_NAME)
                key.SetValue(CvRegConstants.HOME_USER_NAME_2, If(credential.UserName, String.Empty))
                key.SetValue(CvRegConstants.HOME_PASSWORD_2, If(credential.Password, String.Empty))
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace ElvaRia.Upload.Components.Data
    Public Class LinkController
        ''' <summary>The tracking code of an online link ("...?code=X" or the bare code).</summary>
        Public Shared Function GetTrackingCode(ByVal link As String) As String
            If String.IsNullOrEmpty(link) Then Return Nothing
            Dim index As Integer = link.IndexOf("code=", StringComparison.OrdinalIgnoreCase)
            Return If(index < 0, link, link.Substring(index + 5).Split("&"c)(0))
        End Function
    End Class
End Namespace
