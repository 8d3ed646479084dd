''' <summary>
''' Holds the web addresses, license-check query parameter names, success reply text, service port
''' and HTTP method names for web requests, with a UK variant beside the default home page and
''' license page addresses.
''' </summary>
Public Class CvWebConstants
    Public Const HOME_PAGE_URL As String = "http://www.vendor.example/home.php"
    Public Const HOME_PAGE_URL_UK As String = "http://www.vendor-uk.example/home.php"
    Public Const DOWNLOAD_PAGE_URL As String = "http://downloads.vendor.example/"
    ''' <summary>
    ''' License page addresses end with "?" so the ln, lk and driveID pairs can be appended
    ''' directly.
    ''' </summary>
    Public Const LICENSE_PAGE_URL As String = "http://www.vendor.example/videolicence/validatevideolicence.php?"
    Public Const LICENSE_PAGE_URL_UK As String = "http://www.vendor-uk.example/videolicence/validatevideolicence.php?"
    ''' <summary>
    ''' The mediastore license page also ends with "?", so the same ln, lk and driveID pairs can
    ''' follow it.
    ''' </summary>
    Public Const LICENSE_PAGE_URL_MEDIASTORE As String = "http://www.vendor.example/videolicence/validatevideolicence_mediastore.php?"
    Public Const LICENSE_PAGE_PARA_NAME As String = "ln"
    Public Const LICENSE_PAGE_PARA_KEY As String = "lk"
    Public Const LICENSE_PAGE_PARA_DRIVE As String = "driveID"
    Public Const LICENSE_PAGE_SUCCESS_RESPONSE As String = "elvaria"

    ''' <summary>
    ''' Same port as UtilConstants.LIBRARY_SERVER_SERVICE_PORT.
    ''' </summary>
    Public Const LIBRARY_SERVER_SERVICE_PORT As Integer = 9053

    ''' <summary>
    ''' HTTP method tokens are case-sensitive, so these stay upper case.
    ''' </summary>
    Public Const HTTP_WEB_REQUEST_METHOD_PUT As String = "PUT"
    Public Const HTTP_WEB_REQUEST_METHOD_HEAD As String = "HEAD"
    Public Const HTTP_WEB_REQUEST_METHOD_GET As String = "GET"
End Class
