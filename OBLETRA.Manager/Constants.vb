' Gathers the literal values the manager shares: window titles, file names, names under the
' XML_CAPTURE prefix, status texts, delimiter tokens, registry value names, default paths,
' time-out and count limits, and numeric event and status codes. Every member is a Const except
' MAX_SUPPORT_SUB_CHANNELS, which is a shared field. Const values are compiled into each caller,
' so a change here reaches only code rebuilt against it.
Option Explicit On

Public Class Constants

	Public Const EDITOR_WINDOW_TITLE As String = "StreamDesk 24-7 Manager"

	Public Const SHOW_FINDER_WINDOW_TITLE As String = "StreamDesk 24-7 Show Finder"

	Public Const DVRMS_PREFIX As String = "DVR_"

    Public Const LOCAL_CAPTURE_XML_FILE As String = "Capture.xml"
    Public Const CONFIG_EXE_FILE_LEGACY As String = "TalmeNexConfig.exe"
    Public Const CONFIG_EXE_FILE As String = "CV247Config.exe"
    Public Const CONFIG_XML_FILE As String = "config.xml"

    Public Const XML_CAPTURE_ROOT_ELEM As String = "CapturedDVBT"

    Public Const XML_CAPTURE_ATTR_FILENAME As String = "FileName"
    Public Const XML_CAPTURE_ATTR_SUBCHANNEL As String = "SubChannel"
    Public Const XML_CAPTURE_ATTR_CHANNEL As String = "Channel"
    Public Const XML_CAPTURE_ATTR_STARTTIME As String = "StartTime"

    Public Const XML_CAPTURE_ATTR_STARTTIMESTAMP As String = "StartTimeStamp"
    Public Const XML_CAPTURE_ATTR_STOPTIMESTAMP As String = "StopTimeStamp"

    Public Const XML_CAPTURE_ATTR_STARTDATE As String = "StartDate"
    Public Const XML_CAPTURE_ATTR_STOPTIME As String = "StopTime"
    Public Const XML_CAPTURE_ATTR_STOPDATE As String = "StopDate"
    Public Const XML_CAPTURE_ATTR_STATUS As String = "Status"
    Public Const XML_CAPTURE_ATTR_ACTUAL_STOPTIME As String = "ActualStopTime"

    Public Const XML_CAPTURE_EDIT_NODE As String = "Edit"
    Public Const XML_CAPTURE_EDIT_ATTR_ID As String = "ID"
    Public Const XML_CAPTURE_EDIT_ATTR_TITLE As String = "Title"
    Public Const XML_CAPTURE_EDIT_ATTR_LOCATION As String = "Location"
    Public Const XML_CAPTURE_EDIT_ATTR_REGION As String = "Region"
    Public Const XML_CAPTURE_EDIT_ATTR_STATE As String = "State"
    Public Const XML_CAPTURE_EDIT_ATTR_COUNTRY As String = "Country"
    Public Const XML_CAPTURE_EDIT_ATTR_DELETED As String = "Deleted"
    Public Const XML_CAPTURE_SPLITPOINTS_NODE As String = "SplitPoints"
    Public Const XML_CAPTURE_DESIRED_CHAPTER_NODE As String = "DesiredChapters"
    Public Const XML_CAPTURE_PRODUCTION_YEAR_NODE As String = "ProductYear"
    Public Const XML_CAPTURE_RATING_NODE As String = "Rating"
    Public Const XML_CAPTURE_DESCRIPTION_NODE As String = "Description"
    Public Const XML_CAPTURE_CUSTOMER_NAME_NODE As String = "CustomerName"
    Public Const XML_CAPTURE_EDIT_STATUS_NODE As String = "EditStatus"
    Public Const XML_CAPTURE_EDIT_ERROR_NODE As String = "Error"
    Public Const XML_CAPTURE_EDIT_IMPORT_FILES_NODE As String = "ImportFiles"
    Public Const XML_CAPTURE_EDIT_SHOW_SUBMIT_ICON_NODE As String = "ShowSubmitIcon"
    Public Const XML_CAPTURE_EDIT_ATTR_TXMODE As String = "TxMode"


    ''' <summary>
    ''' Ten million units of one hundred nanoseconds make one second, so multiplying or dividing by
    ''' this converts between seconds and 100-nanosecond counts; for example 3 seconds is 30,000,000
    ''' units.
    ''' </summary>
    Public Const ONE_HUNDRED_NANO_SECS As Long = 10000000

    Public Const NOT_IMPORTED As String = "Not Imported"
    Public Const CONVERTING As String = "Converting"
    Public Const COMPLETED As String = "Completed"
    Public Const QUEUED As String = "Queued"

	''' <summary>
	''' Two distinct multi-character tokens named as line and word delimiters; any text that itself
	''' contains one of them would be cut at that point when split on it.
	''' </summary>
	Public Const LINE_DEL As String = "@#cr#@"
	Public Const WORD_DEL As String = "@#d#@"


	''' <summary>
	''' Multi-line text built from CRLF pairs into a blank line and a five-item numbered list; item
	''' 5 names the 'Name' registry value, the same string as REGKEY_247_SERVER below, so the two
	''' must change together.
	''' </summary>
	Public Const SHARED_FOLD_ACCESS_ERROR As String = "Some possible reasons are:" & vbCrLf & vbCrLf & _
	"1. C:\TalmeNex folder on the 24-7 is not accessible." & vbCrLf & _
	"2. The StreamDesk 24-7 Manager and the 24-7 device are not in the same Workgroup or Domain." & vbCrLf & _
	"3. The 24-7 device is offline." & vbCrLf & _
	"4. A hard drive may have stopped working on the 24-7 device." & vbCrLf & _
	"5. An invalid registry: 'Name' value was presented on the StreamDesk 24-7 Manager machine."

	Public Const REGKEY_247_SERVER As String = "Name"
	Public Const REGKEY_247_UserName As String = "UserName"
	Public Const REGKEY_247_Password As String = "Password"
	Public Const REGKEY_SOURCE_VIDEO_PATH As String = "ConversionFilePath"
	Public Const REGKEY_REMOTE_CVL_SERVER_IP As String = "remoteServerIP"

	''' <summary>
	''' The source video default ends in a backslash while the server path does not, so code that
	''' appends to either must handle the separator differently.
	''' </summary>
	Public Const DEFAULT_SOURCE_VIDEO_PATH As String = "StreamDesk\247\"
	Public Const DEFAULT_247_SERVER_PATH As String = "TalmeNex"

	Public Const LOG_FILE_PADDING As Short = 45
	Public Const WAIT_FOR_LOCAL_CAPTURE_XML_TIME_OUT As Integer = 6000
	Public Const WAIT_FOR_THREAD_START_TIME_OUT As Integer = 3000

	Public Const MAXIMUM_247_SUPPORT As Integer = 3

	Public Const LIVE_PREVIEW_WINDOW_TITLE As String = "StreamDesk 24-7 Live Preview"
	''' <summary>
	''' EC_BUFFERING_DATA_START shares the value 1 with EC_COMPLETE and AM_LOADSTATUS_LOADINGDESCR,
	''' and the DONE and CLOSED values are both 0, so these parameter values only mean something
	''' next to the event code they are grouped under.
	''' </summary>
	Public Const EC_COMPLETE As Long = 1
	Public Const EC_BUFFERING_DATA As Long = &H11
	Public Const EC_BUFFERING_DATA_START As Long = 1
	Public Const EC_BUFFERING_DATA_DONE As Long = 0

	Public Const EC_LOADSTATUS As Long = &H43
	Public Const AM_LOADSTATUS_CLOSED As Long = 0
	Public Const AM_LOADSTATUS_LOADINGDESCR As Long = 1
	Public Const AM_LOADSTATUS_LOADINGMCAST As Long = 2
	Public Const AM_LOADSTATUS_LOCATING As Long = 3
	Public Const AM_LOADSTATUS_CONNECTING As Long = 4
	Public Const AM_LOADSTATUS_OPENING As Long = 5
	Public Const AM_LOADSTATUS_OPEN As Long = 6

	Public Const MAXIMUM_AUTO_CHAPTER_NUMBERS As Integer = 50

    ''' <summary>
    ''' Unlike the rest this is a shared field, not a constant: any code can change it at run time,
    ''' and every later reader sees the new value.
    ''' </summary>
    Public Shared MAX_SUPPORT_SUB_CHANNELS As Integer = 8

End Class
