''' <summary>
''' Gathers compile-time constants shared across the code: service names, text encoding and culture
''' names, relative folder names for library storage and the home cache, cache file-name prefixes
''' and extensions, a log size limit, web timeouts and buffer sizes, and short cache and footer
''' codes. Being Const, each value is copied into the code that reads it, so other assemblies see a
''' change only after they are rebuilt.
''' </summary>
Public Class CvDataConstants

    Public Const LIBRARY_SERVER_SERVICE_NAME As String = "ElvaRia Library Server"
    Public Const LIBRARY_HOME_SERVICE_NAME As String = "ElvaRia Online Upload Service"

    Public Const DEFAULT_STREAM_TEXT_ENCODE_FORMAT As String = "utf-8"
    Public Const DATETIME_CULTURE_INFO_AU As String = "en-AU"
    Public Const DATETIME_CULTURE_INFO_US As String = "en-US"

#Region "Data Storage Constants"

    ''' <summary>
    ''' Every folder name here ends with a backslash, so a base path that ends with a separator,
    ''' plus one of these, plus a file name forms a full path by plain concatenation.
    ''' </summary>
    Public Const LIBRARY_LOG_DIR As String = "Logs\"
    Public Const LIBRARY_COVER_IMAGE_DIR As String = "CoverImages\"
    Public Const LIBRARY_VIDEO_CHAPTER_DIR As String = "Files\"
    Public Const LIBRARY_IMAGE_COLLECTION_DIR As String = "Images\"
    Public Const LIBRARY_AUDIO_COLLECTION_DIR As String = "Audio\"
    Public Const LIBRARY_LEARNING_OBJECT_DIR As String = "LearningObjects\"
    Public Const LIBRARY_RESOURCE_DIR As String = "Resources\"
    Public Const LIBRARY_SUBTITLE_DIR As String = "Subtitles\"

    ''' <summary>
    ''' HOME_CACHE_SYNC and HOME_CACHE_DIR begin with this root text, so both folders lie beneath
    ''' it.
    ''' </summary>
    Public Const HOME_CACHE_ROOT As String = "Cache\"
    Public Const HOME_CACHE_SYNC As String = "Cache\Converted Files\"
    Public Const HOME_CACHE_DIR As String = "Cache\Home\"
    ''' <summary>
    ''' Same text as LIBRARY_COVER_IMAGE_DIR.
    ''' </summary>
    Public Const HOME_CACHE_COVER_IMAGE_DIR As String = "CoverImages\"
    Public Const HOME_CACHE_THUMBNAIL_DIR As String = "Thumbnails\"
    Public Const HOME_CACHE_MEDIA As String = "Media\"
    Public Const UTILITY_TEMP_DIR_NAME As String = "ElvaRia\ElvaRiaUtil\"

    Public Const HOME_CACHE_MEDIA_PREFIX As String = "CV_"

    Public Const HOME_RESOURCE_PREFIX As String = "CVR_"
    Public Const HOME_COVER_IMAGE_PREFIX As String = "CVCI_"
    Public Const HOME_THUMBNAIL_PREFIX As String = "CVCH_"
    Public Const HOME_SUBTITLE_FILE_PREFIX As String = "CVS_"
    Public Const HOME_IMAGE_EXTENSION As String = ".jpg"

    ''' <summary>
    ''' Marked obsolete without the error flag, so code that uses it still compiles, with a warning;
    ''' its value equals HOME_VIDEO_EXTENSION_WMV.
    ''' </summary>
    <Obsolete("Multiple formats are in use. Use the constants with extension name as post fix.")>
    Public Const HOME_VIDEO_EXTENSION As String = ".wmv"
    Public Const HOME_CACHE_MEDIA_EXTENSION As String = ".cache"

    ''' <summary>
    ''' The common postfix of CV files before it was upgrade to H264.
    ''' </summary>
    Public Const HOME_VIDEO_EXTENSION_WMV As String = ".wmv"

    ''' <summary>
    ''' The common postfix of CV home files (post H264 release)
    ''' </summary>
    Public Const HOME_VIDEO_EXTENSION_H264 As String = ".mp4"

#End Region

#Region "Library Database Constants"

    ''' <summary>
    ''' 2 * 1024 * 1024 = 2,097,152 bytes, held as a Long.
    ''' </summary>
    Public Const MAX_LOG_FILE_SIZE As Long = 2 * 1024 * 1024

#End Region

#Region "Utility Constants"
    Public Const UTILITY_LOG_CATEGORY_NAME As String = "ElvaRia Utility"
    Public Const UTILITY_LOG_FILE As String = "ElvaRiaCvLog.txt"

#End Region

#Region "Web and File Access Timeouts and Buffers"

    ''' <summary>
    ''' In milliseconds: 45 * 60 * 1000 = 2,700,000, which is 45 minutes and well inside the Integer
    ''' range.
    ''' </summary>
    Friend Const UPLOAD_REQUEST_TIMEOUT As Integer = 45 * 60 * 1000
    Friend Const UPLOAD_MAX_SEND_BUFFER_SIZE As Integer = 128 * 1024
    Friend Const UPLOAD_MAX_READ_BUFFER_SIZE As Integer = 1024 * 1024

    Friend Const DOWNLOAD_RESPONSE_TIMEOUT As Integer = 5 * 60 * 1000
    Friend Const DOWNLOAD_MAX_READ_BUFFER_SIZE As Integer = 128 * 1024

    ''' <summary>
    ''' &amp;H10000 is 65,536 bytes; UtilConstants has a constant of the same name set to
    ''' &amp;H2000000.
    ''' </summary>
    Friend Const MAX_READ_BUFFER_SIZE As Long = (&H10000)

#End Region

#Region "Constants related to cache and upload "
    Friend Const CLK_HOME_CACHE_TYPE_COVER As String = "CoverImage"
    Friend Const CLK_HOME_CACHE_TYPE_THUMBNAIL As String = "Thumbnail"
    Friend Const CLK_HOME_CACHE_TYPE_FILE As String = "File"
    Friend Const CLK_HOME_CACHE_TYPE_CACHE_ORIGINAL As String = "OriginalCache"

    Friend Const CLK_FOOTER_CACHE_COVER_IMAGE As String = "cic"
    Friend Const CLK_FOOTER_CACHE_FILE As String = "vc"
    Friend Const CLK_FOOTER_CACHE_FILE_ORIGINAL As String = "vco"
    Friend Const CLK_FOOTER_CACHE_THUMBNAIL As String = "vct"


    ''' <summary>
    ''' vs, vc, vco and vct all start with v, so code that tests only a leading character cannot
    ''' tell them from the video chapter code.
    ''' </summary>
    Friend Const CLK_FOOTER_IMAGE_COLLECTION As String = "ic"
    Friend Const CLK_FOOTER_COVER_IMAGE As String = "i"
    Friend Const CLK_FOOTER_VIDEO_CHAPTER As String = "v"
    Friend Const CLK_FOOTER_VIDEO_SUBTITLE As String = "vs"
    Friend Const CLK_FOOTER_RESOURCE As String = "r"
    Friend Const CLK_FOOTER_XML As String = "x"

#End Region

End Class
