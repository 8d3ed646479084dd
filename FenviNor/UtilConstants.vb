' Holds an older, combined set of constants: log names, website addresses and licence check
' parameters, player, library and home registry names, a database file name, service names and a
' port, timeouts and buffers, web request methods and text formats. Many values repeat those in
' CvDataConstants, CvDbConstants and CvRegConstants, and a few differ from their counterparts
' there.
Imports System

''' <summary>
''' The True argument makes any use of this class a compile error rather than a warning, so no code
''' that compiles can read these constants.
''' </summary>
<System.Obsolete("No longer in use. Use other constant classes instead.", True)> Public Class UtilConstants

#Region "Utility Constants"
    Public Const UTILITY_LOG_CATEGORY_NAME As String = "ElvaRia Utility"
    Public Const UTILITY_LOG_FILE As String = "ElvaRiaCvLog.txt"

#End Region

#Region "Website Constants"
    Public Const ELVARIA_HOME_PAGE As String = "http://www.vendor.example/home.php"
    Public Const ELVARIA_HOME_PAGE_UK As String = "http://www.vendor-uk.example/home.php"
    Public Const ELVARIA_DOWNLOAD_PAGE As String = "http://downloads.vendor.example/"
    ''' <summary>
    ''' This address ends with a question mark, ready for a query string; the two parameter names
    ''' and the response text that follow are kept next to it.
    ''' </summary>
    Public Const ELVARIA_LICENSE_PAGE As String = "http://www.vendor.example/videolicence/validatevideolicence.php?"
    Public Const ELVARIA_LICENSE_PAGE_PARA_NAME As String = "ln"
    Public Const ELVARIA_LICENSE_PAGE_PARA_KEY As String = "lk"
    Public Const ELVARIA_LICENSE_PAGE_SUCCESS_RESPONSE As String = "elvaria"

#End Region

#Region "Player Registry Constants"

    Public Const PLAYER_REGISTRY_KEY_NAME As String = "Software\ElvaRia\ElvaRia"
    Public Const PLAYER_REGISTRY_REMOTE_SERVER_IP As String = "ServerIP"

#End Region

#Region "Library Registry Constants"
    ''' <summary>
    ''' Regsitry key for library registry entries
    ''' </summary>
    Public Const LIBRARY_REGISTRY_KEY_NAME As String = "SOFTWARE\ElvaRia\ElvaRia Library"

    Public Const LIBRARY_REGISTRY_LICENSE_NAME As String = "School Name"
    Public Const LIBRARY_REGISTRY_LICENSE_KEY As String = "License Key"
    ''' <summary>
    ''' This key represents the base folder path where 
    ''' binaries will be saved
    ''' </summary>
    Public Const LIBRARY_REGISTRY_DATA_PATH As String = "DataPath"

    Public Const LIBRARY_REGISTRY_REMOTE_SERVER_IP As String = "remoteServerIP"

    Public Const LIBRARY_REGISTRY_DEBUG_MODE As String = "DebugModeOn"
    Public Const LIBRARY_REGISTRY_LOCAL_DB_PATH As String = "DatabasePath"
    Public Const LIBRARY_REGISTRY_LOCAL_DATA_PATH As String = "DataPath"

    Public Const LIBRARY_REGISTRY_PROXY_ENABLE As String = "useProxyServer"
    Public Const LIBRARY_REGISTRY_PROXY_ADDRESS As String = "proxyAddress"
    Public Const LIBRARY_REGISTRY_PROXY_PORT As String = "proxyPort"
    Public Const LIBRARY_REGISTRY_PROXY_USER_NAME As String = "proxyUserName"
    Public Const LIBRARY_REGISTRY_PROXY_USER_NAME_2 As String = "ProxyUser"
    Public Const LIBRARY_REGISTRY_PROXY_PASSWORD As String = "proxyPassword"
    Public Const LIBRARY_REGISTRY_PROXY_PASSWORD_2 As String = "ProxyPass"

#End Region

#Region "Home Registry Constants"
    ''' <summary>
    ''' Registry key for home registry entries
    ''' </summary>
    Public Const HOME_REGISTRY_KEY_NAME As String = "SOFTWARE\ElvaRia\ElvaRia Upload"

    Public Const HOME_REGISTRY_USER_NAME As String = "HomeManagerName"
    Public Const HOME_REGISTRY_PASSWORD As String = "HomeManagerPassword"

    Public Const HOME_REGISTRY_WEB_REQUEST_KEEP_ALIVE As String = "WebRequestKeepAlive"

#End Region

#Region "CVDB Constants"
    Public Const CVDB_FILE_NAME As String = "CVDB.mdb"
    Public Const CVDB_SOURCE_URL_DISCOVERY As String = "http://home.vendor.example/"
#End Region

#Region "Library Server Service Specific Constants"

    Public Const LIBRARY_SERVER_SERVICE_NAME As String = "ElvaRia Library Server"
    Public Const LIBRARY_HOME_SERVICE_NAME As String = "ElvaRia Online Upload Service"
    ''' <summary>
    ''' A port number held as an Integer; the two service names above match those in
    ''' CvDataConstants.
    ''' </summary>
    Public Const LIBRARY_SERVER_SERVICE_PORT As Integer = 9053

#End Region

#Region "Web and File Access Timeouts and Buffers"

    ''' <summary>
    ''' Same values as in CvDataConstants: 2,700,000 and 300,000 milliseconds for the timeouts, and
    ''' 131,072 and 1,048,576 bytes for the buffers.
    ''' </summary>
    Friend Const UPLOAD_REQUEST_TIMEOUT As Integer = 45 * 60 * 1000
    Friend Const UPLOAD_MAX_SEND_BUFFER_SIZE As Integer = 128 * 1024
    Friend Const UPLOAD_MAX_READ_BUFFER_SIZE As Integer = 1024 * 1024

    Friend Const DOWNLOAD_RESPONSE_TIMEOUT As Integer = 5 * 60 * 1000
    Friend Const DOWNLOAD_MAX_READ_BUFFER_SIZE As Integer = 128 * 1024

    ''' <summary>
    ''' &amp;H2000000 is 33,554,432 bytes, which is 512 times the 65,536 of the constant with the
    ''' same name in CvDataConstants.
    ''' </summary>
    Friend Const MAX_READ_BUFFER_SIZE As Long = (&H2000000)

#End Region

#Region "Web Request Constants"

    ''' <summary>
    ''' PUT is Friend while HEAD is Public, so only HEAD is visible outside the assembly.
    ''' </summary>
    Friend Const HTTP_WEB_REQUEST_METHOD_PUT As String = "PUT"
    Public Const HTTP_WEB_REQUEST_METHOD_HEAD As String = "HEAD"

#End Region

#Region "Data Constants"

    Public Const DEFAULT_STREAM_TEXT_ENCODE_FORMAT As String = "utf-8"
    Public Const DATETIME_CULTURE_INFO_AU As String = "en-AU"
    Public Const DATETIME_CULTURE_INFO_US As String = "en-US"

#End Region

End Class
