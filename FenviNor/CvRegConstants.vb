''' <summary>
''' Lists registry key paths and value names for the player, the two Windows services, the library
''' and the home side. Key paths and value names are kept apart: a key path such as LIBRARY_KEY_NAME
''' names the key, and names such as LIBRARY_DATA_PATH select values inside it. Windows registry
''' names ignore case, so the mixed casing of Software and SOFTWARE has no effect.
''' </summary>
Public Class CvRegConstants

#Region "Central Player Registry"

    Public Const PLAYER_KEY_NAME As String = "Software\ElvaRia\ElvaRia"
    Public Const PLAYER_REMOTE_SERVER_IP As String = "ServerIP"

#End Region

#Region "Global Key Names"

    ''' <summary>
    ''' This is the prefix of the Windows service keys; each of the two service key paths below
    ''' equals this prefix followed by the matching service name in CvDataConstants, written out in
    ''' full rather than joined.
    ''' </summary>
    Friend Const SYSTEM_SERVICES_KEY_NAME As String = "SYSTEM\CurrentControlSet\Services\"

#End Region

#Region "ElvaRia Library Server Service"
    Public Const SERVER_SERVICE_KEY_NAME As String = _
      "SYSTEM\CurrentControlSet\Services\ElvaRia Library Server"
    Public Const HOME_SERVICE_KEY_NAME As String = _
      "SYSTEM\CurrentControlSet\Services\ElvaRia Online Upload Service"
    ''' <summary>
    ''' Under a Windows service key, the ImagePath value holds the command line of the service
    ''' program.
    ''' </summary>
    Public Const SERVICE_IMAGE_PATH As String = "ImagePath"

#End Region

#Region "Library Registry"

    ''' <summary>
    ''' Regsitry key for library registry entries
    ''' </summary>
    Public Const LIBRARY_KEY_NAME As String = "SOFTWARE\ElvaRia\ElvaRia Library"
    Public Const LIBRARY_LICENSE_NAME As String = "School Name"
    Public Const LIBRARY_LICENSE_KEY As String = "License Key"
    ''' <summary>
    ''' This key represents the base folder path where 
    ''' binaries will be saved
    ''' </summary>
    Public Const LIBRARY_DATA_PATH As String = "DataPath"
    Public Const LIBRARY_LOCALCACHE_DATA_PATH As String = "LocalCachePath"
    Public Const LIBRARY_SERVER_MAIN_NIC As String = "NIC"
    Public Const LIBRARY_SERVER_ALLOW_REMOTE_ADMIN As String = "allowRemoteAdmin"
    Public Const LIBRARY_REMOTE_SERVER_IP As String = "remoteServerIP"
    Public Const LIBRARY_REMOTE_SERVER_NAME As String = "remoteServerName"
    Public Const LIBRARY_REMOTE_DATABASE_FILE_PATH As String = "remoteDatabasePath"

    ''' <summary>
    ''' Remote counterparts of the data path and local cache path value names.
    ''' </summary>
    Public Const LIBRARY_REMOTE_BINARY As String = "remoteDataPath"
    Public Const LIBRARY_REMOTE_LOCAL_CACHE As String = "RemoteLocalCachePath"

    Public Const LIBRARY_DEBUG_MODE As String = "DebugModeOn"
    Public Const LIBRARY_LOCAL_DATABASE_PATH As String = "DatabasePath"
    ''' <summary>
    ''' Same value name as LIBRARY_DATA_PATH, so both constants refer to the one DataPath entry.
    ''' </summary>
    Public Const LIBRARY_LOCAL_DATA_PATH As String = "DataPath"

    Public Const LIBRARY_PROXY_ENABLE As String = "useProxyServer"
    Public Const LIBRARY_PROXY_ADDRESS As String = "proxyAddress"
    Public Const LIBRARY_PROXY_PORT As String = "proxyPort"
    Public Const LIBRARY_PROXY_USER_NAME As String = "proxyUserName"
    ''' <summary>
    ''' Each proxy credential has two value names, this one and the one without the _2 suffix, which
    ''' differ in spelling and casing.
    ''' </summary>
    Public Const LIBRARY_PROXY_USER_NAME_2 As String = "ProxyUser"
    Public Const LIBRARY_PROXY_PASSWORD As String = "proxyPassword"
    Public Const LIBRARY_PROXY_PASSWORD_2 As String = "ProxyPass"

    Public Const LIBRARY_BINARY_DATA_REMOVAL As String = "RemoveBinaryData"
#End Region

#Region "Home Registry"

    ''' <summary>
    ''' Registry key for home registry entries
    ''' </summary>
    Public Const HOME_KEY_NAME As String = "SOFTWARE\ElvaRia\ElvaRia Home"
    Public Const HOME_LOCAL_SERVER_ADDRESS As String = "CacheServerAddress"
    ''' <summary>
    ''' The two user name and password pairs, numbered _1 and _2, name different registry values
    ''' under HOME_KEY_NAME.
    ''' </summary>
    Public Const HOME_USER_NAME_1 As String = "HomeManagerName"
    Public Const HOME_PASSWORD_1 As String = "HomeManagerPassword"
    Public Const HOME_USER_NAME_2 As String = "HomeAccountName"
    Public Const HOME_PASSWORD_2 As String = "HomeAccountPassword"

    Public Const HOME_WIRELESS_LICENSE_KEY As String = "WirelessLicence"
    Public Const HOME_WEB_REQUEST_KEEP_ALIVE As String = "WebRequestKeepAlive"

    Public Const HOME_LOCAL_CACHE_ENABLE As String = "LocalCacheEnabled"
    Public Const HOME_LOCAL_CACHE_LOCATION As String = "LocalCacheLocation"

    Public Const HOME_CONFIG_FILE As String = "HomeConfigFile"

    Public Const HOME_CONVERSION_PROFILE As String = "ConversionProfile"

    Public Const HOME_ALLOW_RESYNC As String = "AllowResync"

    Public Const HOME_H264_ENCODER As String = "H264Encoder"

    Public Const WIRELESS_ENABLED As String = "WirelessEnabled"
    Public Const WIRELESS_ALLOW_RECONVERT As String = "AllowReconvert"

    Public Const LIBRARY_ALLOW_WMV_REENCODE As String = "AllowWmvReencode"

#End Region
End Class
