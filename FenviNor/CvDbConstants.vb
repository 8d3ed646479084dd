''' <summary>
''' Groups default values for database records, source address strings, a cache URL template with
''' its three placeholder tokens, and enums for home status bits, the content permission default and
''' object type numbers.
''' </summary>
Public Class CvDbConstants

    Friend Const DEFAULT_RECORD_EXPORTABLE As Integer = 1
    Friend Const DEFAULT_RECORD_PERMISSION As Integer = &H0

    Friend Const DEFAULT_CHAPTER_PERMISSION As Integer = &H0

    Friend Const DEFAULT_RESOURCE_PERMISSION As Integer = &H0

    Friend Const DEFAULT_DATABASE_WAIT_TIMEOUT As Long = 0

    Public Const CVDB_SOURCE_URL_DISCOVERY As String = "http://home.vendor.example/"
    Public Const CVDB_SOURCE_URL_EXCHANGE_UK As String = "http://exchange.vendor-uk.example/"

    ''' <summary>
    ''' Each brace token here equals one of the three CACHE_URL_PARA constants below, so replacing
    ''' the host, port and record ID tokens with real values yields either a player link or a script
    ''' tag.
    ''' </summary>
    Public Const CACHE_URL As String = "http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/Player.htm?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}"
    Public Const CACHE_URL_EMBEDDED As String = "<script src=""http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/e.js?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}""></script>"
    Public Const CACHE_URL_PARA_HOST As String = "{93618D1C-71E3-4119-8AF7-4F62B78DF099}"
    Public Const CACHE_URL_PARA_PORT As String = "{92C528F7-4190-4d7c-B76D-5564655F02B4}"
    Public Const CACHE_URL_PARA_RECORD_ID As String = "{A1778BA9-72A9-4a71-85BC-7F16F52BD470}"

    ''' <summary>
    ''' The bits are powers of two, so states combine with Or; for example Synchronized Or Uploaded
    ''' is 1 + 4 = 5, and 5 And Compressed is 0.
    ''' </summary>
    <Flags()>
    Public Enum HomeStatus As Integer
        None = 0
        Synchronized = 1
        Compressed = 2
        Uploaded = 4
        ResourceUploaded = 8
        CompressError = 16
        Cached = 32
        PendingForUpload = 64
        Uploadable = 128
        DvrError = 256
        WaitingForOnlineSync = 512
        ElvaRiaOnline = 1024
        [Shared] = 2048
    End Enum

    ''' <summary>
    ''' Undefined (the default 0 of a record) means the record takes its category's permission.
    ''' </summary>
    Public Enum ContentPermissionValue As Integer
        Undefined = 0
    End Enum

    ''' <summary>
    ''' The ObjectTypeID values of CV_Videos, as ClkPackage.ObjectType numbers them.
    ''' </summary>
    Public Enum CvObjectTypes As Integer
        ''' <summary>
        ''' The values are copied from ClkPackage.ObjectType, so a CvObjectTypes value converts to
        ''' that type and back without change.
        ''' </summary>
        Videos = ClkPackage.ObjectType.Video
        Audios = ClkPackage.ObjectType.Audio
        ImageCollections = ClkPackage.ObjectType.ImageCollection
        LearningObjects = ClkPackage.ObjectType.LearningObject
        PodcastEpisodes = ClkPackage.ObjectType.PodcastEpisodes
    End Enum

End Class
