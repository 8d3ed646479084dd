''' <summary>
''' Gathers the usage report's fixed values: a long thread wait of 45 * 60 * 1000 = 2,700,000
''' milliseconds, filter labels, log settings, template and output file naming, GUID-formatted
''' marker strings, numeric summary codes, service request command numbers, and Excel range, field
''' and parameter names. The class holds only constants and no state, so callers read them through
''' the class name without creating an instance. The request command numbers repeat the values of
''' the BinaryRequests, DetailRequests and SearchRequests enums, so a number changed here must also
''' change in the matching enum.
''' </summary>
Class CvConstants
    '/// <summary>
    '/// The wait time for thread for 45 min 2700*1000
    '/// </summary>
    '/// <remarks></remarks>
    Public Const THREAD_WAIT_TIME_LONG As Integer = 45 * 60 * 1000 

    '/// <summary>
    '/// Filter values
    '/// </summary>
    '/// <remarks></remarks>
    Public Const FILTER_ALL_USERS As String = "ALL USERS"
    ''' <summary>
    ''' Like FILTER_ALL_USERS above, a plain upper-case text label rather than one of the
    ''' GUID-formatted marker strings used further down.
    ''' </summary>
    Public Const FILTER_ALL_DOMAINS As String = "ALL DOMAINS"

    '/// <summary>
    '/// Usage Report Logger
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_LOG_DEFAULT_LEVEL As CvLog.MessageDetailLevel = CvLog.MessageDetailLevel.ErrorTrace
    Public Const CV_USAGE_REPORT_LOG_FILE As String = "ElvaRiaUsageReportLog.txt"
    ''' <summary>
    ''' 1048576 is 1024 × 1024, one mebibyte when read as a byte count.
    ''' </summary>
    Public Const CV_USAGE_REPORT_LOG_MAX_SIZE As Long = 1048576
    ''' <summary>
    ''' This is not the category CvLog assigns: CvLog's shared constructor sets its CategoryName
    ''' from CV_USAGE_REPORT_NAMESPACE ("UsageReport") instead.
    ''' </summary>
    Public Const CV_USAGE_REPORT_LOG_CATE_NAME As String = "ElvaRia Usage Report"

    '/// <summary>
    '/// Usage Report Name Space
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_NAMESPACE As String = "UsageReport"

    '/// <summary>
    '/// UsageReport templet file name
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_TEMPLET_RESOURCE_NAME As String = "ElvaRiaUsageReportTemplate.xls"

    '/// <summary>
    '/// Usage report prefix
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_PREFIX As String = "ElvaRiaUsageReport_"

    '/// <summary>
    '/// The file extension
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_EXTENSION As String = ".xls"

    '/// <summary>
    '/// Default blank value
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_DEFAULT_BLANK_VALUE As String = "{3623A0F6-FA29-475e-A000-EEC06B1F1450}"

    '/// <summary>
    '/// Statistics info title column
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_STATISTICS_INFO_TITLE_COLUMN_NUMBER As Integer = 1

    '/// <summary>
    '/// Search criteria info
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_SEARCH_CRITERIA_USER As String = "{2983EAAF-D367-4695-9D8E-0075244B2E5B}"
    ''' <summary>
    ''' Each search criteria marker is a separate fixed GUID-formatted string, so the four values
    ''' stay distinct from one another and from ordinary report text.
    ''' </summary>
    Public Const CV_USAGE_REPORT_SEARCH_CRITERIA_DOMAIN As String = "{18F0965F-0EE1-481e-89E9-BCB02E978571}"
    Public Const CV_USAGE_REPORT_SEARCH_CRITERIA_DATE_FROM As String = "{BA837EE9-A6A7-485c-ACEE-9FE19F321406}"
    Public Const CV_USAGE_REPORT_SEARCH_CRITERIA_DATE_TO As String = "{AD43900A-EAE9-492b-8F47-1DE5332E273A}"

    '/// <summary>
    '/// Statistics info for summary tab
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_VIDEO_ACCESSED As Integer = 98765000
    ''' <summary>
    ''' Summary codes rise by 10 from 98765000 to 98765140, fifteen values in all, and each one is
    ''' unique; a new code must not reuse any of them.
    ''' </summary>
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_VIDEO_CHAPTER_DOWNLOADED As Integer = 98765010
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_DISTINCT_VIDEO_CHAPTER_DOWNLOADED As Integer = 98765020
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_AUDIO_ACCESSED As Integer = 98765030
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_AUDIO_CHAPTER_DOWNLOADED As Integer = 98765040
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_DISTINCT_AUDIO_CHAPTER_DOWNLOADED As Integer = 98765050
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_IMAGE_COLLECTION_ACCESSED As Integer = 98765060
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_IMAGE_COLLECTION_ITEM_DOWNLOADED As Integer = 98765070
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_DISTINCT_IMAGE_COLLECTION_ITEM_DOWNLOADED As Integer = 98765080
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_LEARNING_OBJECT_ACCESSED As Integer = 98765090
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_LEARNING_OBJECT_ITEM_DOWNLOADED As Integer = 98765100
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_DISTINCT_LEARNING_OBJECT_ITEM_DOWNLOADED As Integer = 98765110
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_LESSON_ACCESSED As Integer = 98765120
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_RESOURCE_DOWNLOADED As Integer = 98765130
    ''' <summary>
    ''' Last code in the summary sequence; the next free step would be 98765150.
    ''' </summary>
    Public Const CV_USAGE_REPORT_STATISTICS_SUMMARY_LIBRARY_SEARCH As Integer = 98765140

    '/// <summary>
    '/// Last access info
    '/// </summary>
    '/// <remarks></remarks>
    Public Const CV_USAGE_REPORT_STATISTICS_LAST_ACCESS_DATE As String = "{B6577B59-99F8-493b-A4AB-772A7C03F07F}"
    ''' <summary>
    ''' The last-access markers follow the same GUID-formatted pattern as the search criteria
    ''' markers and differ from all of them.
    ''' </summary>
    Public Const CV_USAGE_REPORT_STATISTICS_LAST_ACCESS_TIME As String = "{07346DA4-0ADD-40fe-81C2-B987A91EBA5F}"
    Public Const CV_USAGE_REPORT_STATISTICS_LAST_ACCESS_CONTENT As String = "{7FDECB1D-FF3A-4b86-9E83-41876B2A6B9B}"

    '/// <summary>
    '/// Request commands for details
    '/// </summary>
    '/// <remarks></remarks>
    Public Const SVC_REQUEST_VIDEO_DETAILS_CMD As Integer = 2
    ''' <summary>
    ''' Each command number equals a member of BinaryRequests, DetailRequests or SearchRequests: 1
    ''' is BinaryRequests.VideoChapter and 2 is DetailRequests.Video, for example. Changing a value
    ''' here without the matching enum member splits the two apart.
    ''' </summary>
    Public Const SVC_REQUEST_VIDEO_CHAPTER_BINARY_CMD As Integer = 1
    Public Const SVC_REQUEST_AUDIO_DETAILS_CMD As Integer = 22
    Public Const SVC_REQUEST_AUDIO_CHAPTER_BINARY_CMD As Integer = 25
    Public Const SVC_REQUEST_IMAGE_COLLECTION_CMD As Integer = 23
    Public Const SVC_REQUEST_IMAGE_BINARY_CMD As Integer = 26
    Public Const SVC_REQUEST_LEARNING_OBJECT_CMD As Integer = 24
    Public Const SVC_REQUEST_LEARNING_OBJECT_BINARY_CMD As Integer = 27
    Public Const SVC_REQUEST_LESSON_DETAILS_CMD As Integer = 6
    ''' <summary>
    ''' 3 equals BinaryRequests.ResourceFile.
    ''' </summary>
    Public Const SVC_REQUEST_RESOURCE_BNIARY_CMD As Integer = 3

    '/// <summary>
    '/// Request commands for searching
    '/// </summary>
    '/// <remarks></remarks>
    Public Const SVC_REQUEST_SEARCH_CMD As Integer = 11
    ''' <summary>
    ''' 11 and 16 equal SearchRequests.Normal and SearchRequests.AdvanceSearch.
    ''' </summary>
    Public Const SVC_REQUEST_SEARCH_ADVANCED_CMD As Integer = 16

    '/// <summary>
    '/// XLS Range name definitions
    '/// </summary>
    '/// <remarks></remarks>
    Public Const XLS_RANGE_SEARCH_CRITERIA As String = "SearchCriteria"
    ''' <summary>
    ''' These strings are Excel named-range names, looked up by name, so each must equal a name
    ''' defined in the workbook being filled.
    ''' </summary>
    Public Const XLS_RANGE_STATISTICS_SUMMARY As String = "StatisticsSummary"
    Public Const XLS_RANGE_STATISTICS_LAST_ACCESS As String = "StatisticsLastAccess"
    Public Const XLS_RANGE_STATISTICS_VIDEO_ACCESS As String = "StatisticsVideoAccess"
    Public Const XLS_RANGE_STATISTICS_AUDIO_ACCESS As String = "StatisticsAudioAccess"
    Public Const XLS_RANGE_STATISTICS_IMAGE_COLLECTION_ACCESS As String = "StatisticsImageCollectionAccess"
    Public Const XLS_RANGE_STATISTICS_LEARNING_OBJECT_ACCESS As String = "StatisticsLearningObjectAccess"

    ''' <summary>
    ''' There is one range name for each detail or binary command above, but only a single
    ''' RequestSearch name is shared by both search commands, 11 and 16.
    ''' </summary>
    Public Const XLS_RANGE_REQUEST_VIDEO_DETAILS_NAME As String = "RequestVideoDetails"
    Public Const XLS_RANGE_REQUEST_VIDEO_CHAPTER_BINARY_NAME As String = "RequestVideoChapterBinary"
    Public Const XLS_RANGE_REQUEST_AUDIO_DETAILS_NAME As String = "RequestAudioDetails"
    Public Const XLS_RANGE_REQUEST_AUDIO_CHAPTER_BINARY_NAME As String = "RequestAudioChapterBinary"
    Public Const XLS_RANGE_REQUEST_IMAGE_COLLECTION_DETAILS_NAME As String = "RequestImageCollectionDetails"
    Public Const XLS_RANGE_REQUEST_IMAGE_BINARY_NAME As String = "RequestImageBinary"
    Public Const XLS_RANGE_REQUEST_LEARNING_OBJECT_DETAILS_NAME As String = "RequestLearningObjectDetails"
    Public Const XLS_RANGE_REQUEST_LEARNING_OBJECT_BINARY_NAME As String = "RequestLearningObjectBinary"
    Public Const XLS_RANGE_REQUEST_LESSON_DETAILS_NAME As String = "RequestLessonDetails"
    Public Const XLS_RANGE_REQUEST_RESOURCE_BINARY_NAME As String = "RequestResourceBinary"
    Public Const XLS_RANGE_REQUEST_SEARCH_NAME As String = "RequestSearch"

    Public Const XLS_RANGE_COLUMN_NAME_PREFIX As String = "F"

    ''' <summary>
    ''' The cell names run from Para2 to Para4; no Para1 constant is defined.
    ''' </summary>
    Public Const XLS_RANGE_CELL_PARA_2 As String = "Para2"
    Public Const XLS_RANGE_CELL_PARA_3 As String = "Para3"
    Public Const XLS_RANGE_CELL_PARA_4 As String = "Para4"

    ''' <summary>
    ''' Each detail field name pairs with a parameter name of the same suffix below, so TypeID goes
    ''' with intTypeID and Domain with lpDomain. The two lists must change together.
    ''' </summary>
    Public Const XLS_DETAILS_TYPE_ID_NAME As String = "TypeID"
    Public Const XLS_DETAILS_RECORD_ID_NAME As String = "RecordID"
    Public Const XLS_DETAILS_DOMAIN_NAME As String = "Domain"
    Public Const XLS_DETAILS_USER_NAME As String = "User"
    Public Const XLS_DETAILS_MACHINE_NAME As String = "Machine"
    Public Const XLS_DETAILS_REQUEST_DATE_NAME As String = "RequestDate"
    Public Const XLS_DETAILS_REQUEST_TIME_NAME As String = "RequestTime"

    ''' <summary>
    ''' These are the parameter names matching the seven detail field names above, in the same
    ''' order.
    ''' </summary>
    Public Const XLS_DETAILS_TYPE_ID_PARA As String = "intTypeID"
    Public Const XLS_DETAILS_RECORD_ID_PARA As String = "intRecordID"
    Public Const XLS_DETAILS_DOMAIN_PARA As String = "lpDomain"
    Public Const XLS_DETAILS_USER_PARA As String = "lpUser"
    Public Const XLS_DETAILS_MACHINE_PARA As String = "lpMachine"
    Public Const XLS_DETAILS_REQUEST_DATE_PARA As String = "lpDate"
    Public Const XLS_DETAILS_REQUEST_TIME_PARA As String = "lpTime"

    ''' <summary>
    ''' Binary rows use FileName in place of the detail RecordID; the other six names are the same
    ''' as in the detail set.
    ''' </summary>
    Public Const XLS_BINARY_TYPE_ID_NAME As String = "TypeID"
    Public Const XLS_BINARY_FILE_NAME_NAME As String = "FileName"
    Public Const XLS_BINARY_DOMAIN_NAME As String = "Domain"
    Public Const XLS_BINARY_USER_NAME As String = "User"
    Public Const XLS_BINARY_MACHINE_NAME As String = "Machine"
    Public Const XLS_BINARY_REQUEST_DATE_NAME As String = "RequestDate"
    Public Const XLS_BINARY_REQUEST_TIME_NAME As String = "RequestTime"

    ''' <summary>
    ''' lpFileName takes the place of intRecordID, and the remaining six parameters equal the detail
    ''' ones.
    ''' </summary>
    Public Const XLS_BINARY_TYPE_ID_PARA As String = "intTypeID"
    Public Const XLS_BINARY_FILE_NAME_PARA As String = "lpFileName"
    Public Const XLS_BINARY_DOMAIN_PARA As String = "lpDomain"
    Public Const XLS_BINARY_USER_PARA As String = "lpUser"
    Public Const XLS_BINARY_MACHINE_PARA As String = "lpMachine"
    Public Const XLS_BINARY_REQUEST_DATE_PARA As String = "lpDate"
    Public Const XLS_BINARY_REQUEST_TIME_PARA As String = "lpTime"

    ''' <summary>
    ''' Search rows carry neither a record id nor a file name, only these six fields.
    ''' </summary>
    Public Const XLS_SEARCH_TYPE_ID_NAME As String = "TypeID"
    Public Const XLS_SEARCH_DOMAIN_NAME As String = "Domain"
    Public Const XLS_SEARCH_USER_NAME As String = "User"
    Public Const XLS_SEARCH_MACHINE_NAME As String = "Machine"
    Public Const XLS_SEARCH_REQUEST_DATE_NAME As String = "RequestDate"
    Public Const XLS_SEARCH_REQUEST_TIME_NAME As String = "RequestTime"

    ''' <summary>
    ''' These are the parameter names for the six search fields, in the same order and with the same
    ''' prefixes as the detail and binary parameters.
    ''' </summary>
    Public Const XLS_SEARCH_TYPE_ID_PARA As String = "intTypeID"
    Public Const XLS_SEARCH_DOMAIN_PARA As String = "lpDomain"
    Public Const XLS_SEARCH_USER_PARA As String = "lpUser"
    Public Const XLS_SEARCH_MACHINE_PARA As String = "lpMachine"
    Public Const XLS_SEARCH_REQUEST_DATE_PARA As String = "lpDate"
    Public Const XLS_SEARCH_REQUEST_TIME_PARA As String = "lpTime"

End Class
