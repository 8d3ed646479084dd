Imports System.IO

''' <summary>
''' Paths are resolved once in the shared constructor and stay fixed for the life of the
''' process.
''' </summary>
Friend Class CvLibraryServerInfo

#Region "Constants"
    ''' <summary> File name of host configuration file. </summary>
    Private Const HOST_CONFIGURATION_FILE_NAME As String = "hosts.xml"

    ''' <summary> File name of profile configuration file. </summary>
    Private Const PROFILE_CONFIGURATION_FILE_NAME As String = "profiles.xml"
#End Region

#Region "Private Methods"
    ''' <summary> Get the path to configuration directory. </summary>
    ''' <returns> The absolute path to the configuration directory. </returns>
    Private Shared Function GetConfigurationDirPath() As String
        Dim configDirPath As String = Nothing
        Dim hostConfigFilePath As String = Nothing
        Dim profileConfigFilePath As String = Nothing

        ' Determine the values of the essential parameters by reading from the registry.
        Using regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
            If regKey IsNot Nothing Then
                Dim valueObj As Object = regKey.GetValue("LibraryServerAppPath")
                ' The registry directory is returned only when both configuration files
                ' already exist there; otherwise the code below falls back to, or moves files
                ' into, a directory.
                If (valueObj IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(CStr(valueObj))) Then
                    ' Normalize the value so that duplicate separator or a trailing separator will not be present.
                    configDirPath = valueObj.ToString().TrimEnd(Path.DirectorySeparatorChar)
                    ' GetFullPath also resolves relative segments, so the same directory
                    ' always yields the same string for the file checks below.
                    configDirPath = Path.GetFullPath(configDirPath)
                    hostConfigFilePath = Path.Combine(configDirPath, HOST_CONFIGURATION_FILE_NAME)
                    profileConfigFilePath = Path.Combine(configDirPath, PROFILE_CONFIGURATION_FILE_NAME)

                    If File.Exists(hostConfigFilePath) AndAlso File.Exists(profileConfigFilePath) Then
                        Return configDirPath
                    End If
                End If
            End If
        End Using

        ' For whatever reason we did not manage to get the directory in which the configuration files
        ' were located (normally this would be the LS application path which would have the 2 
        ' configuration files) we will then decide to use the database for retrieving them.
        If String.IsNullOrEmpty(configDirPath) Then
            ' This is reached only when the registry key or value is missing. A registry
            ' directory without the files is kept, and the files are moved into it below.
            configDirPath = Path.GetDirectoryName(DatabaseFilePath)
            hostConfigFilePath = Path.Combine(configDirPath, HOST_CONFIGURATION_FILE_NAME)
            profileConfigFilePath = Path.Combine(configDirPath, PROFILE_CONFIGURATION_FILE_NAME)
        End If


        ' Transfer the stale configuration files if they exist in the database path.
        Dim dbDirPath As String = Path.GetDirectoryName(DatabaseFilePath)
        Dim dbDirFilePath As String = Path.Combine(dbDirPath, HOST_CONFIGURATION_FILE_NAME)
        Dim dbDirProfilePath As String = Path.Combine(dbDirPath, PROFILE_CONFIGURATION_FILE_NAME)

        ' The directory is created first so that the move or copy has a destination.
        If Not Directory.Exists(configDirPath) Then Directory.CreateDirectory(configDirPath)

        Try
            ' The move is tried first, and a copy only if it throws, which leaves the
            ' database-side file in place. When both directories are the same, the existence
            ' check stops a file being moved onto itself.
            If (Not File.Exists(hostConfigFilePath)) AndAlso File.Exists(dbDirFilePath) Then
                File.Move(dbDirFilePath, hostConfigFilePath)
            End If
        Catch ex As Exception
            ' The conditions are rechecked before copying, so an existing target is never
            ' replaced. A failed copy is ignored.
            Try
                If (Not File.Exists(hostConfigFilePath)) AndAlso File.Exists(dbDirFilePath) Then
                    File.Copy(dbDirFilePath, hostConfigFilePath)
                End If
            Catch
            End Try
        End Try


        Try
            ' The same move-then-copy rule applies to the profile file.
            If (Not File.Exists(profileConfigFilePath)) AndAlso File.Exists(dbDirProfilePath) Then
                File.Move(dbDirProfilePath, profileConfigFilePath)
            End If
        Catch ex As Exception
            Try
                If (Not File.Exists(profileConfigFilePath)) AndAlso File.Exists(dbDirProfilePath) Then
                    File.Copy(dbDirProfilePath, profileConfigFilePath)
                End If
            Catch
            End Try
        End Try

        ' This is returned even when neither configuration file could be placed.
        Return configDirPath
    End Function
#End Region


#Region "Shared Constructor"
    ''' <summary>
    ''' DatabaseFilePath must be set before GetConfigurationDirPath runs, because its fallback
    ''' directory comes from it.
    ''' </summary>
    Shared Sub New()
        ' Get the path of database of the Library Server.
        Using netEx As New FenviNor.CvNetEx
            IsLibraryServer = netEx.IsLocalLibraryServer()
            DatabaseFilePath = netEx.GetLibraryServerDatabasePath()
            BinaryDirPath = netEx.GetLibraryServerDataPath()
        End Using

        ConfigurationDirPath = GetConfigurationDirPath()
    End Sub
#End Region

#Region "Public Shared Properties"
    Public Shared Property IsLibraryServer As Boolean
    Public Shared Property DatabaseFilePath As String
    Public Shared Property BinaryDirPath As String
    Public Shared Property ConfigurationDirPath As String
    ''' <summary>
    ''' This is recomputed on every read, so changing ConfigurationDirPath also moves it. For
    ''' example, "C:\LS" gives "C:\LS\hosts.xml".
    ''' </summary>
    Public Shared ReadOnly Property HostConfigurationFilePath As String
        Get
            Return Path.Combine(ConfigurationDirPath, HOST_CONFIGURATION_FILE_NAME)
        End Get
    End Property

    Public Shared ReadOnly Property ProfileConfigurationFilePath As String
        Get
            Return Path.Combine(ConfigurationDirPath, PROFILE_CONFIGURATION_FILE_NAME)
        End Get
    End Property
#End Region

End Class
