''' <summary>
''' This class is used to store some contants for Upload Service.
''' </summary>
Friend Class ServiceConstants

#Region "Registry keys"

    Public Const DIVX_TOOLBAR_KEY_NAME As String = "Software\DivXNetworks\DivXToolbar"

    Public Const DIVX_TOOLBAR_ENABLE_MENU_NAVIGATION As String = "EnableMenuNav"
    Public Const DIVX_TOOLBAR_MENU_ALWAYS_ON_TOP As String = "MenuAlwaysOnTop"
    Public Const DIVX_TOOLBAR_NOTIFY_FEATURE As String = "NotifyUser"

#End Region

#Region "Home Settings Constants"

    '----- Advanced Settings

    'Max number of converters
    Public Const HOME_MAX_CONVERTERS As String = "MaxNumberOfConverters"
    'Max number of upload threads
    Public Const HOME_MAX_UPLOADS As String = "MaxNumberOfUploads"

    '----- Log file locations

    ' default ElvaRia Online service log path is: <bin>:\Logs\ElvaRia online\Service\
    ' default log file: ElvaRiaOnlineGeneralLog.txt : for basic service statuses
    '                 : ElvaRiaOnlineUploadLog.txt  : for upload threads and processes
    '                 : ElvaRiaOnlineConversionLog.txt : for conversion threads and processes

    Public Const HOME_SERVICE_LOG_DIR As String = "ElvaRia Online\Service\"
    ''' <summary>
    ''' These file names are appended directly to the log folder path, which ends with a
    ''' separator.
    ''' </summary>
    Public Const HOME_SERVICE_GENERAL_LOG_FILE As String = "ElvaRiaOnlineGeneralLog.txt"
    Public Const HOME_SERVICE_CONVERSION_LOG_FILE As String = "ElvaRiaOnlineConversionLog.txt"
    Public Const HOME_SERVICE_UPLOAD_LOG_FILE As String = "ElvaRiaOnlineUploadLog.txt"
    Public Const HOME_SERVICE_LOG_CATE_NAME As String = "ElvaRia Online Upload Service"
    ''' <summary>
    ''' 2^20 = 1048576 bytes (1 MiB): ServiceBriefLog.CleanUpLog rotates a log larger than this.
    ''' </summary>
    Public Const HOME_SERVICE_LOG_MAX_SIZE As Long = 2 ^ 20
    ''' <summary>
    ''' Same value as MAX_NUMBER_OF_LOG_FILES in ServiceBriefLog (3).
    ''' </summary>
    Public Const HOME_SERVICE_LOG_MAX_ERROR_NUM As Integer = 3
    ''' <summary>
    ''' Used as the suffix of rotated logs, so there is at most one archive per log per day.
    ''' </summary>
    Public Const HOME_SERVICE_LOG_TIME_STAMP_FORMAT As String = "yyyyMMdd"
    Public Const HOME_SERVICE_EXECUTABLE_FILE_NAME As String = "ValmeNia.exe"

    '----- Basic file extension

    Public Const TEXT_FILE_EXTENSION As String = ".txt"

    ' File check sum
    Public Const DEFAULT_EMPTY_CHECKSUM As String = "00000000000000000000000000000000"
    Public Const ALTER_EMPTY_CHECKSUM As String = "00000000-0000-0000-0000-000000000000"

    '----- Package Constants

    ' Upload and service URLs
    Public Const HOME_RESOURCE_URL As String = "http://media.example/resources/"
    Public Const HOME_THUMBNAIL_URL As String = "http://media.example/chapterimages/"
    Public Const HOME_COVER_IMAGE_URL As String = "http://media.example/coverimages/"

    Public Const HOME_CONVERSION_PROFILE_PREFIX As String = "ConversionProfile"
    Public Const HOME_KEEP_CONVERTED_FILES As String = "KeepConvertedFiles"

    '----- Temp work folder

    Public Const TEMP_FILE_EXTENSION As String = ".tmp"

    '''     "ElvaRia" folder is a shared root folder for different application windows. It is located
    '''     in Common Document folder which is Environment.SpecialFolder.CommonDocuments on Window Vista and
    '''     Window 7. This constant does not include the root folder name, which is "ElvaRia".
    Public Const HOME_SERVICE_WORKING_DIR As String = "ElvaRia\ElvaRia Online\Service\"

    '''     Cv_WorkingDir is a working directory to save temp files during the time program runs
    '''     All of the files in this folder will be considered as temp files, everything will be cleaned up
    '''     when the program ends. All temp files these programs create have to go to this folder.
    Public Const CV_TEMP_DIR As String = "ElvaRia\Temp\"

#End Region

#Region "Code related constants"

    Public Const DEFAULT_THUMBNAIL_TIME_FRAME As Integer = 30

    '----- Configuratio

    Public Const HOME_WEB_SERVICE_KEEP_ALIVE_DEFAULT As Integer = 1
    Public Const HOME_CACHE_ENABLED_DEFAULT As Integer = 1

    '----- Conversion time out

    Public Const MEDIA_CONVERSION_TIMEOUT As Integer = 10 * 60 * 1000 '--- 10 minutes

    ''' <summary>
    ''' In milliseconds: 20 * 60 * 1000 = 1200000, twice MEDIA_CONVERSION_TIMEOUT (600000).
    ''' </summary>
    Public Const CONTROLLER_WAIT_TIMEOUT As Integer = 20 * 60 * 1000 '--- 20 minutes

    '----- Thread controlling

    Public Const THREAD_WAIT_TIME_MIN As Integer = 100
    Public Const THREAD_WAIT_TIME_NORMAL As Integer = 2000
    Public Const THREAD_WAIT_TIME_MAX As Integer = 4000

    Public Const SYNC_DATABASE_WAIT_TIME_SHORT As Integer = 6180
    Public Const SYNC_DATABASE_WAIT_TIME_LONG As Integer = 0

    Public Const START_TIME_OFFSET As Integer = 10 '--- seconds
    Public Const MIN_TIME_GAP_BETWEEN_TASKS As Integer = 30 '--- seconds

    '----- Auto update

    Public Const CONFIGURATION_AUTO_UPDATE_INTERVAL As Integer = 1

    '----- Uploader constants

    Public Const MIN_UPLOAD_TIMEOUT As Integer = 60 * 1000 '--- milliseconds
    ''' <summary>
    ''' 2^25 = 33554432 bytes.
    ''' </summary>
    Public Const MAX_READ_BUFFER_SIZE As Integer = 2 ^ 25 '--- 32 MBs

    '----- Maximum numbers

    Public Const MAX_NUM_CONVERTERS As Integer = 2 '--- number of converter processes
    Public Const MAX_NUM_UPLOADERS As Integer = 2 '--- number of uploader processes
    ''' <summary>
    ''' 2^23 + 2^21 = 8388608 + 2097152 = 10485760 bytes (10 MiB).
    ''' </summary>
    Public Const MAX_RESOURCE_FILE_SIZE As Integer = 2 ^ 23 + 2 ^ 21

    ''' <summary>
    ''' 2^29 = 536870912 bytes (512 MiB), the same value as MIN_FREE_SPACE_HD.
    ''' </summary>
    Public Const MAX_TMP_FILE_HASH_SIZE As Long = 2 ^ 29

    '----- Minimum free disk space

    Public Const MIN_FREE_SPACE_HD As Long = 2 ^ 29

    '----- Aspect ratio
    Public Const ASPECT_RATIO_NORMAL As Double = 4.0 / 3.0
    ''' <summary>
    ''' 16 / 9 is about 1.78.
    ''' </summary>
    Public Const ASPECT_RATIO_WIDE As Double = 16.0 / 9.0
    Public Const ASPECT_RATIO_14_9 As Double = 14.0 / 9.0   '= 1.56
    ''' <summary>
    ''' Same value as ASPECT_RATIO_WIDE.
    ''' </summary>
    Public Const ASPECT_RATIO_DEFAULT As Double = 16.0 / 9.0   '= 1.78

#End Region

#Region "TEXT CONTANTS"
    Public Const DATABASE_LOCAL_BACKUP_DIR As String = "Temp\Backup" '--- Location of the local database backup
#End Region
End Class
