Imports System.IO
Imports System.Security.Principal

''' <summary>
''' Start-up checks of the account the service runs under and of its data folders. A folder check
''' throws when the service can't create, write and delete a file there.
''' </summary>
Friend Class EnvironmentAnalyst

    Public Shared Sub AnalyzeAuthenticationInfo()
        Using identity As WindowsIdentity = WindowsIdentity.GetCurrent()
            ServerLog.Log(String.Format("The service runs as {0} (authentication: {1}, authenticated: {2}).", identity.Name, identity.AuthenticationType, identity.IsAuthenticated))
        End Using
    End Sub

    Public Shared Sub AnalyzeFolderPermissionsBinaryDirPath(ByVal dirPath As String)
        AnalyzeFolderPermissions(dirPath)
    End Sub

    Public Shared Sub AnalyzeFolderPermissionsLocalCacheDirPath(ByVal dirPath As String)
        AnalyzeFolderPermissions(dirPath)
    End Sub

    ''' <summary>
    ''' Takes the database file path; its folder is checked.
    ''' </summary>
    Public Shared Sub AnalyzeFolderPermissionsDatabaseFileDirPath(ByVal databaseFilePath As String)
        AnalyzeFolderPermissions(Path.GetDirectoryName(databaseFilePath))
    End Sub

    Private Shared Sub AnalyzeFolderPermissions(ByVal dirPath As String)
        If String.IsNullOrWhiteSpace(dirPath) Then
            Throw New DirectoryNotFoundException("The folder is not set.")
        End If
        If Not Directory.Exists(dirPath) Then
            Throw New DirectoryNotFoundException(String.Format("The folder {0} does not exist.", dirPath))
        End If

        Dim probeFilePath As String = Path.Combine(dirPath, String.Format("~permission_{0}.tmp", Guid.NewGuid().ToString("N")))
        File.WriteAllText(probeFilePath, "permission check")
        File.Delete(probeFilePath)
    End Sub

End Class
