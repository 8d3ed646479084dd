''' <summary>
''' Holds compile-time values shared across the program: the log file name and size limit, update
''' intervals, navigation and playback limits, input delay bounds and subtitle defaults.
''' </summary>
Friend Class CvConstants

#Region " Constants "

    ''' <summary>
    ''' CvLog appends this name to its Logs\ folder path both when writing the log and when checking
    ''' its size.
    ''' </summary>
    Friend Const EDITOR_LOG_NAME As String = "DorvoVelLog.txt"
    ''' <summary>
    ''' The hh specifier gives a 12-hour clock with no AM/PM marker.
    ''' </summary>
    Friend Const TIME_STAMP_FORMAT As String = "hh:mm:ss.fff"
    ''' <summary>
    ''' 1048576 bytes is 1024 × 1024. CvLog.CleanUpLog deletes the log once it grows past this size.
    ''' </summary>
    Friend Const MAX_LOG_FILE_SIZE As Long = 1048576
    Friend Const DEFAULT_MAX_NUM_RECENT_OPENED_MOVIES As Integer = 6
    Friend Const TRACKBAR_UPDATE_FREQUENCY As Long = 61
    Friend Const TRACKBAR_NAVIGATION_SMALL_CHANGES As Long = 200
    Friend Const TRACKBAR_NAVIGATION_LARGE_CHANGES As Long = 30000
    Friend Const DATAGRIDVIEW_UPDATE_FREQUENCY As Long = 61
    Friend Const SUBTITLEBAR_UPDATE_FREQUENCY As Long = 61
    Friend Const DEFAULT_AUTO_SAVE_INTERVAL As Long = 60000
    Friend Const MAX_CONTROL_UPDATE_FREQUENCY As Long = 1800000
    ''' <summary>
    ''' Matches the ".srt" that CommandLineInfo appends when building subtitle paths.
    ''' </summary>
    Friend Const DEFAULT_SUBTITLE_FILE_EXTENSION As String = ".srt"
    Friend Const SUBTITLE_TEXT_PREVIEW_FONT_SIZE As Single = 11.25F
    Friend Const NORMAL_PLAYBACK_RATE As Double = 1.0
    Friend Const NORMAL_PLAYBACK_SOUND_PITCH_RATE As Double = 1.0
    Friend Const PLAYBACK_SPEED_OFFSET_RATIO As Double = 0.618
    Friend Const FORM_ADJUST_PLAYBACK_SPEED_STANDARD_SPEED As Integer = 100
    Friend Const MAX_NAVIGATION_SPEED As Long = 100000000
    ''' <summary>
    ''' Navigation speed runs from MIN to MAX with NORMAL between them, and accuracy likewise runs
    ''' from 0 to 5 with 3 as normal.
    ''' </summary>
    Friend Const MIN_NAVIGATION_SPEED As Long = 10000
    Friend Const NORMAL_NAVIGATION_SPEED As Long = 30000000
    Friend Const NORMAL_NAVIGATION_SPEED_SCALE As Integer = 10
    Friend Const NORMAL_NAVIGATION_SPEED_ACCURACY As Integer = 3
    Friend Const MAX_NAVIGATION_SPEED_ACCURACY As Integer = 5
    Friend Const MIN_NAVIGATION_SPEED_ACCURACY As Integer = 0
    ''' <summary>
    ''' Input delay is zero or negative, from -5000 up to 0, with -300 as the default.
    ''' </summary>
    Friend Const NORMAL_INPUT_DELAY As Decimal = -300D
    Friend Const MAX_INPUT_DELAY As Decimal = 0D
    Friend Const MIN_INPUT_DELAY As Decimal = -5000D

#End Region

End Class
