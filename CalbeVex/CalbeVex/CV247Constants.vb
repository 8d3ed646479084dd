Namespace CalbeVex
''' <summary>
''' Shared names, paths, keys and timeouts. Values read back from disk, XML or the registry must
''' keep their exact text, or stored data stops matching.
''' </summary>
Public Class CV247Constants
    ''' <summary>
    ''' These four names are separate literals rather than being built from CV_247_NAME, so a change
    ''' to the product name has to be made in each of them.
    ''' </summary>
    Public Const CV_247_NAME As String = "ElvaRia 24-7"
    Public Const CV_247_InstallerName As String = "ElvaRia 24-7 Install Application"
    Public Const CV_247_UpgraderName As String = "ElvaRia 24-7 Upgrade Application"
    Public Const CV_247_ConfigAppName As String = "ElvaRia 24-7 Configuration Utility"

    ''' <summary>
    ''' Each background service gets a display name, an installer name and an uninstaller name in
    ''' this three-line pattern. The subtitle and indexing groups below follow the same pattern.
    ''' </summary>
    Public Const OBLETRA_RECORDING_SERVICE_DISPLAY_NAME = "ElvaRia 24-7 Recording Service"
    Public Const OBLETRA_RECORDING_SERVICE_INSTALLER = "ElvaRia 24-7 Recording Service Installer"
    Public Const OBLETRA_RECORDING_SERVICE_UNINSTALLER = "ElvaRia 24-7 Recording Service Uninstaller"

    ''' <summary>
    ''' Binary names carry no folder. A full path is OBLETRA_INSTALL_FOLDER &amp; name, for example
    ''' "C:\TalmeNex\CVCaptureWinService.exe", which works because the folder ends with a backslash.
    ''' </summary>
    Public Const OBLETRA_RECORDING_SERVICE_BINARY_NAME = "CVCaptureWinService.exe"
    Public Const OBLETRA_CAPTURE_SERVICE_BINARY_NAME = "TalmeNexCaptureService.exe"

    ''' <summary>
    ''' The recording service's install and uninstall executables use the LIBRARY_247 prefix, while
    ''' the other two services keep their installer executables under OBLETRA_ names.
    ''' </summary>
    Public Const LIBRARY_247_EXECUTABLE_INSTALL_SERVICE = "InstallTalmeNexService.exe"
    Public Const LIBRARY_247_EXECUTABLE_UNINSTALL_SERVICE = "UninstallTalmeNexService.exe"

    ''' <summary>
    ''' In this group _INSTALLER and _UNINSTALLER are display names. The executables with the same
    ''' role are the three constants that follow.
    ''' </summary>
    Public Const OBLETRA_SUBTITLE_POSTPROCESSING_SERVICE_DISPLAY_NAME = "ElvaRia 24-7 Subtitle Post-Processing Service"
    Public Const OBLETRA_SUBTITLE_POSTPROCESSING_SERVICE_INSTALLER = "ElvaRia 24-7 Subtitle Post-Processing Service Installer"
    Public Const OBLETRA_SUBTITLE_POSTPROCESSING_SERVICE_UNINSTALLER = "ElvaRia 24-7 Subtitle Post-Processing Service Uninstaller"

    ''' <summary>
    ''' OBLETRA_SUBTITLE_SERVICE_INSTALLER is an .exe file name, while
    ''' OBLETRA_SUBTITLE_POSTPROCESSING_SERVICE_INSTALLER above is a display name. The two differ
    ''' only in the middle word, so check which one a call needs.
    ''' </summary>
    Public Const OBLETRA_SUBTITLE_POSTPROCESSING_SERVICE_BINARY_NAME = "TalmeNexSubtitlePostProcessingService.exe"
    Public Const OBLETRA_SUBTITLE_SERVICE_INSTALLER = "InstallTalmeNexSubtitlePostProcessingService.exe"
    Public Const OBLETRA_SUBTITLE_SERVICE_UNINSTALLER = "UninstallTalmeNexSubtitlePostProcessingService.exe"

    ''' <summary>
    ''' As in the subtitle group, _INSTALLER and _UNINSTALLER here are display names. The indexing
    ''' group's executables instead end in _INSTALLER_BINARY and _UNINSTALLER_BINARY.
    ''' </summary>
    Public Const OBLETRA_TS_INDEXING_SERVICE_DISPLAY_NAME = "ElvaRia 24-7 Transport Stream Indexing Service"
    Public Const OBLETRA_TS_INDEXING_SERVICE_INSTALLER = "ElvaRia 24-7 Transport Stream Indexing Service Installer"
    Public Const OBLETRA_TS_INDEXING_SERVICE_UNINSTALLER = "ElvaRia 24-7 Transport Stream Indexing Service Uninstaller"

    Public Const OBLETRA_TS_INDEXING_SERVICE_BINARY_NAME = "TalmeNexTransportStreamIndexingService.exe"
    Public Const OBLETRA_TS_INDEXING_SERVICE_INSTALLER_BINARY = "InstallTalmeNexTransportStreamIndexingService.exe"
    Public Const OBLETRA_TS_INDEXING_SERVICE_UNINSTALLER_BINARY = "UninstallTalmeNexTransportStreamIndexingService.exe"


    ''' <summary>
    ''' This is CV_247_CONFIG_UTILITY_FILE_NAME without ".exe". That is the form
    ''' Process.GetProcessesByName takes, because process names there have no extension.
    ''' </summary>
    Public Const CV_247_ConfigUtilityProcessName As String = "TalmeNexConfig"

    ''' <summary>
    ''' These are bare file names, meant to be joined to a folder constant. None of them begins with
    ''' a backslash.
    ''' </summary>
    Public Const CV_247_CONFIG_UTILITY_FILE_NAME As String = "TalmeNexConfig.exe"
    Public Const CV_247_CAPTURE_DLL_FILE_NAME As String = "CV247Capture.dll"
    Public Const CV_247_UTILITY_DLL_FILE_NAME As String = "CalbeVex.dll"
    Public Const CV_247_PROXY_DLL_FILE_NAME = "ZalroNex.dll"
    Public Const CV_247_SCHEDULER_DLL_FILE_NAME As String = "ScheduleTimer.dll"
    Public Const CV_247_SERVICE_UTILITY_FILE_NAME As String = "Verifide.ServiceUtils.dll"
    ''' <summary>
    ''' ".ax" is the extension of a DirectShow filter module. Such a module is a DLL that is
    ''' registered as a filter.
    ''' </summary>
    Public Const CV_247_DVB2SRT_AX_FILE_NAME As String = "CVDvbTeletext2Srt.ax"
    Public Const CV_247_SERVICE_INSTALL_DLL As String = "CV247ServiceInstall.dll"

    Public Const OBLETRA_CAPTURE_TUNER_APP As String = "CV247CaptureCMD.exe"
    ''' <summary>
    ''' The name ends in ".dll.zip", which marks an archive rather than a loadable DLL.
    ''' </summary>
    Public Const CUNEIFORM_ZIP_FILE As String = "CuneiForm.dll.zip"
    Public Const DVB2SRT_EXEC_FILE As String = "CVDVBSub2SRT.exe"

    Public Const OBLETRA_SUBTITLE_SERVICE_DLL As String = "CV247SubtitlePostProcessingDLL.dll"
    Public Const OBLETRA_SUBTITLE_INDEX_DLL As String = "CVSubtitleIndexer.dll"
    Public Const OBLETRA_LUCENE_DLL As String = "Lucene.Net.dll"

    ''' <summary>
    ''' Command-line executables, named separately from the service binaries above.
    ''' </summary>
    Public Const OBLETRA_CMD_TS_INDEXING As String = "CV247TSIndexCMD.exe"
    Public Const OBLETRA_CMD_TS2SUB As String = "CVDVBSubtitleExtractCMD.exe"
    Public Const OBLETRA_CMD_MHEG5_EPG_COLLECT As String = "CVMHEGDecode.exe"


    ''' <summary>
    ''' Folder constants end with a backslash, so a file name can be appended by plain
    ''' concatenation.
    ''' </summary>
    Public Const OBLETRA_INSTALL_FOLDER As String = "C:\TalmeNex\"
    ''' <summary>
    ''' OBLETRA_LOG_FOLDER2 is the Pipe subfolder of OBLETRA_LOG_FOLDER. It sits inside that folder
    ''' and is not a second top-level log folder.
    ''' </summary>
    Public Const OBLETRA_LOG_FOLDER As String = "C:\TalmeNex\Log\"
    Public Const OBLETRA_LOG_FOLDER2 As String = "C:\TalmeNex\Log\Pipe\"
    ''' <summary>
    ''' Unlike the folders around it, this has no drive letter, so it is a relative path to join
    ''' under a base folder.
    ''' </summary>
    Public Const OBLETRA_CAPTURE_XML_TEMP_FOLDER As String = "ElvaRia\247\FileWatch\"
    ''' <summary>
    ''' This is a subfolder of OBLETRA_INSTALL_FOLDER spelled out in full. Moving the install folder
    ''' means changing this line as well.
    ''' </summary>
    Public Const OBLETRA_CUNEIFORM_PATH As String = "C:\TalmeNex\CuneiForm\"

    ''' <summary>
    ''' The temporary store is a sibling folder, "C:\TalmeNex\IndexCache.tmp\", with ".tmp" added to
    ''' the folder name. It is not a subfolder of SRTIndexStore.
    ''' </summary>
    Public Const SRTIndexStore As String = "C:\TalmeNex\IndexCache\"
    Public Const SRTTmpIndexStore As String = "C:\TalmeNex\IndexCache.tmp\"

    ''' <summary>
    ''' Also relative, with a trailing backslash.
    ''' </summary>
    Public Const WORKING_FOLDER As String = "ElvaRiaUtil\"
    ''' <summary>
    ''' The drive letter is fixed, so this path does not follow a Windows installation on another
    ''' drive.
    ''' </summary>
    Public Const LOCAL_SYSTEM_TEMP_FOLDER As String = "C:\Windows\temp\"
    ''' <summary>
    ''' This is a bare file name with no folder. Each caller decides where it lives.
    ''' </summary>
    Public Const CV_247_CONFIG_XML_FILE As String = "config.xml"

    ''' <summary>
    ''' The capture file has one TS variant and two backup names. The backups differ only in the
    ''' "_bak" or "_bak2" suffix before ".xml".
    ''' </summary>
    Public Const RECORDED_VIDEO_XML_FILE As String = "24_7_Capture.xml"
    Public Const RECORDED_TS_VIDEO_XML_FILE As String = "TS_Capture.xml"
    Public Const RECORDED_VIDEO_XML_BAK_FILE As String = "24_7_Capture_bak.xml"
    Public Const RECORDED_VIDEO_XML_BAK_FILE2 As String = "24_7_Capture_bak2.xml"

    ''' <summary>
    ''' These are bare XML file names, in the same style as the capture files above.
    ''' </summary>
    Public Const DVBT_TUNING_FILE As String = "DigitalTvChannel.xml"
    Public Const CHANNEL_SIGNAL_FILE As String = "TunerSignalStatistics.xml"

    ''' <summary>
    ''' Both are declared without As, unlike most of the file names near them.
    ''' </summary>
    Public Const UTILITY_UPGRADE_CONFIG_FILE_NAME = "TalmeNexUpgradeConfig.xml"
    Public Const OBLETRA_ACCOUNT_XML_FILE = "CV247Account.xml"

    ''' <summary>
    ''' Element and attribute names of the capture XML files. Renaming one means files written
    ''' earlier no longer match by name.
    ''' </summary>
    Public Const XML_CAPTURE_ROOT_ELEM As String = "CapturedDVBT"
    ''' <summary>
    ''' Each Program element sits under the CapturedDVBT root and carries the attributes named
    ''' below.
    ''' </summary>
    Public Const XML_CAPTURE_PROG_ELEM As String = "Program"
    Public Const XML_CAPTURE_ATTR_FILENAME As String = "FileName"
    Public Const XML_CAPTURE_ATTR_SUBCHANNEL As String = "SubChannel"
    Public Const XML_CAPTURE_ATTR_CHANNEL As String = "Channel"
    ''' <summary>
    ''' Start and stop each have a separate time attribute, date attribute and timestamp attribute.
    ''' Stop also has ActualStopTime, so code that writes one side should write the matching one.
    ''' </summary>
    Public Const XML_CAPTURE_ATTR_STARTTIME As String = "StartTime"
    Public Const XML_CAPTURE_ATTR_STARTDATE As String = "StartDate"
    Public Const XML_CAPTURE_ATTR_STARTTIMESTAMP As String = "StartTimeStamp"
    Public Const XML_CAPTURE_ATTR_STOPTIMESTAMP As String = "StopTimeStamp"
    Public Const XML_CAPTURE_ATTR_STOPTIME As String = "StopTime"
    Public Const XML_CAPTURE_ATTR_STOPDATE As String = "StopDate"
    Public Const XML_CAPTURE_ATTR_ACTUAL_STOPTIME As String = "ActualStopTime"
    Public Const XML_CAPTURE_ATTR_STATUS As String = "Status"
    Public Const XML_CAPTURE_ATTR_SHARE_SHOW As String = "ShareShow"

    ''' <summary>
    ''' "Param" also appears as XML_CONFIG_ATTR_PARAM below. The text is the same for two different
    ''' files, so renaming one of them does not require renaming the other.
    ''' </summary>
    Public Const XML_STATISTICS_NODE As String = "Statistics"
    Public Const XML_STATISTICS_ELEM As String = "Param"
    Public Const XML_SIGNALTIME_NODE As String = "Time"
    Public Const XML_SIGNAL_FREQ As String = "Frequency"
    Public Const XML_SIGNAL_LOCK As String = "Signal_Lock"
    Public Const XML_SIGNAL_PRESENT As String = "Signal_Present"
    Public Const XML_SIGNAL_STRENGTH As String = "Signal_Strength"
    Public Const XML_SIGNAL_QUALITY As String = "Signal_Quality"

    ''' <summary>
    ''' Attribute names for the account credentials and parameters in the configuration XML.
    ''' </summary>
    Public Const XML_CONFIG_ATTR_ACCOUNTID As String = "AccountID"
    Public Const XML_CONFIG_ATTR_PASSWORD As String = "Password"
    Public Const XML_CONFIG_ATTR_USERNAME As String = "Username"
    Public Const XML_CONFIG_ATTR_PARAM As String = "Param"

    ''' <summary>
    ''' This is a bare file name with no folder, in the same way as the file names above.
    ''' </summary>
    Public Const UTILITY_LOG_FILE = "TalmeNexUpgrade_Log.txt"

    ' Following constants are related to CountryCode and Culture
    Public Const AUS_COUNTRY_CODE As Int16 = 61

    ''' <summary>
    ''' These are the English name and the three-letter and two-letter codes for country code 61.
    ''' The NZL and GBR groups repeat the same layout.
    ''' </summary>
    Public Const AUS_COUNTRY_NAME As String = "Australia"
    Public Const AUS_COUNTRY_NAME_ALPHA_3 As String = "AUS"
    Public Const AUS_COUNTRY_NAME_ALPHA_2 As String = "AU"

    ''' <summary>
    ''' Space-separated peers, each with a ",0xN" flag suffix as in the Windows Time manual peer
    ''' list. The _WIN7 form below lists plain host names only.
    ''' </summary>
    Public Const AUS_DEFAULT_NTP As String = "0.au.pool.ntp.org,0x1 1.au.pool.ntp.org,0x2 2.au.pool.ntp.org,0x3 3.au.pool.ntp.org,0x4"
    ''' <summary>
    ''' Both strings list the same four hosts. A change to one list should be made in the other as
    ''' well.
    ''' </summary>
    Public Const AUS_DEFAULT_NTP_WIN7 As String = "0.au.pool.ntp.org 1.au.pool.ntp.org 2.au.pool.ntp.org 3.au.pool.ntp.org"

    ''' <summary>
    ''' DVB-T channel bandwidth in MHz: 7 here, and 8 for New Zealand and the United Kingdom.
    ''' </summary>
    Public Const AUS_DVBT_BANDWIDTH As Integer = 7

    ''' <summary>
    ''' The base ends with "/", and each page below is this base followed by a relative path.
    ''' Changing the base therefore moves all five AUS pages at once.
    ''' </summary>
    Public Const LOCAL_WEBSITE_AUS As String = "http://au.tvvendor.example/"

    ''' <summary>
    ''' Each page URL ends with "?" so a query string can be appended directly.
    ''' </summary>
    Public Const VALIDATE_USER_ACCOUNT_PHP_PAGE_AUS As String = LOCAL_WEBSITE_AUS & "24_7/validate_24_7_account.php?"
    ''' <summary>
    ''' The same five pages exist for each of the three countries; only the base constant differs.
    ''' </summary>
    Public Const SET_TIME_SERVER_ID_PHP_PAGE_AUS As String = LOCAL_WEBSITE_AUS & "24_7/set_time_servers.php?"
    Public Const OBLETRA_UPDATE_PHP_PAGE_AUS As String = LOCAL_WEBSITE_AUS & "24_7/obletra_update.php?"
    Public Const SHOW_UPLOAD_PAGE_AUS As String = LOCAL_WEBSITE_AUS & "24_7/set_editing_list.php?"
    ''' <summary>
    ''' This is the reading half of a pair: set_editing_list.php sends the list and
    ''' get_editing_list.php fetches it.
    ''' </summary>
    Public Const SHOW_DOWNLOAD_PAGE_AUS As String = LOCAL_WEBSITE_AUS & "24_7/get_editing_list.php?"

    ''' <summary>
    ''' 64 is the value CV247CultureInfo.SetCulture maps to the culture "en-NZ".
    ''' </summary>
    Public Const NZL_COUNTRY_CODE As Int16 = 64

    ''' <summary>
    ''' The NZL group mirrors the AUS group line for line.
    ''' </summary>
    Public Const NZL_COUNTRY_NAME As String = "New Zealand"
    Public Const NZL_COUNTRY_NAME_ALPHA_3 As String = "NZL"
    Public Const NZL_COUNTRY_NAME_ALPHA_2 As String = "NZ"

    ''' <summary>
    ''' The same four-host layout as AUS, in both the flagged form and the plain form.
    ''' </summary>
    Public Const NZL_DEFAULT_NTP As String = "0.nz.pool.ntp.org,0x1 1.nz.pool.ntp.org,0x2 2.nz.pool.ntp.org,0x3 3.nz.pool.ntp.org,0x4"
    Public Const NZL_DEFAULT_NTP_WIN7 As String = "0.nz.pool.ntp.org 1.nz.pool.ntp.org 2.nz.pool.ntp.org 3.nz.pool.ntp.org"

    ''' <summary>
    ''' An 8 MHz channel, as the bandwidth note at AUS_DVBT_BANDWIDTH states.
    ''' </summary>
    Public Const NZL_DVBT_BANDWIDTH As Integer = 8

    ''' <summary>
    ''' The NZL pages are built from this base in the same way as the AUS pages.
    ''' </summary>
    Public Const LOCAL_WEBSITE_NZL As String = "http://nz.tvvendor.example/"

    ''' <summary>
    ''' These are the same five relative paths as the AUS pages, joined to LOCAL_WEBSITE_NZL.
    ''' </summary>
    Public Const VALIDATE_USER_ACCOUNT_PHP_PAGE_NZL As String = LOCAL_WEBSITE_NZL & "24_7/validate_24_7_account.php?"
    Public Const SET_TIME_SERVER_ID_PHP_PAGE_NZL As String = LOCAL_WEBSITE_NZL & "24_7/set_time_servers.php?"
    Public Const OBLETRA_UPDATE_PHP_PAGE_NZL As String = LOCAL_WEBSITE_NZL & "24_7/obletra_update.php?"
    Public Const SHOW_UPLOAD_PAGE_NZL As String = LOCAL_WEBSITE_NZL & "24_7/set_editing_list.php?"
    Public Const SHOW_DOWNLOAD_PAGE_NZL As String = LOCAL_WEBSITE_NZL & "24_7/get_editing_list.php?"

    ''' <summary>
    ''' 44 is the value CV247CultureInfo.SetCulture maps to the culture "en-GB".
    ''' </summary>
    Public Const GBR_COUNTRY_CODE As Int16 = 44

    ''' <summary>
    ''' The UK group also mirrors the AUS layout.
    ''' </summary>
    Public Const GBR_COUNTRY_NAME As String = "United Kingdom"
    Public Const GBR_COUNTRY_NAME_ALPHA_3 As String = "GBR"
    Public Const GBR_COUNTRY_NAME_ALPHA_2 As String = "UK"

    ''' <summary>
    ''' The same pool layout as AUS and NZL, in its flagged form and its plain form.
    ''' </summary>
    Public Const GBR_DEFAULT_NTP As String = "0.uk.pool.ntp.org,0x1 1.uk.pool.ntp.org,0x2 2.uk.pool.ntp.org,0x3 3.uk.pool.ntp.org,0x4"
    Public Const GBR_DEFAULT_NTP_WIN7 As String = "0.uk.pool.ntp.org 1.uk.pool.ntp.org 2.uk.pool.ntp.org 3.uk.pool.ntp.org"

    ''' <summary>
    ''' An 8 MHz channel, the same as NZL.
    ''' </summary>
    Public Const GBR_DVBT_BANDWIDTH As Integer = 8

    ''' <summary>
    ''' The UK pages below are built from this base.
    ''' </summary>
    Public Const LOCAL_WEBSITE_GBR As String = "http://uk.tvvendor.example/"

    ''' <summary>
    ''' These are the same five relative paths, joined to LOCAL_WEBSITE_GBR.
    ''' </summary>
    Public Const VALIDATE_USER_ACCOUNT_PHP_PAGE_GBR As String = LOCAL_WEBSITE_GBR & "24_7/validate_24_7_account.php?"
    Public Const SET_TIME_SERVER_ID_PHP_PAGE_GBR As String = LOCAL_WEBSITE_GBR & "24_7/set_time_servers.php?"
    Public Const OBLETRA_UPDATE_PHP_PAGE_GBR As String = LOCAL_WEBSITE_GBR & "24_7/obletra_update.php?"
    Public Const SHOW_UPLOAD_PAGE_GBR As String = LOCAL_WEBSITE_GBR & "24_7/set_editing_list.php?"
    Public Const SHOW_DOWNLOAD_PAGE_GBR As String = LOCAL_WEBSITE_GBR & "24_7/get_editing_list.php?"

    ''' <summary>
    ''' There is one label for each of the five time-server choices, from the global pool through to
    ''' no synchronization.
    ''' </summary>
    Public Const GLOBAL_TIME_SERVER_DESC As String = "Global"
    Public Const USER_DEFINED_TIME_SERVER_DESC As String = "User Defined"
    Public Const WAN_ADDC_TIME_SERVER_DESC As String = "Wide Area Acitve Directory Domain Controller"
    Public Const LAN_ADDC_TIME_SERVER_DESC As String = "Local Area Acitve Directory Domain Controller"
    Public Const NO_TIME_SERVER_SYNC_DESC As String = "No Time Server Sync"

    'Following constanst are related to Registries
    Public Const CV_247_REG_TIME_SERVER_FLAG As String = "userEnteredTimeServer"
    ''' <summary>
    ''' These names belong to registry values. The names are what gets looked up, so renaming one
    ''' loses access to values that were stored earlier.
    ''' </summary>
    Public Const CV_247_REG_TIME_SERVER_CONN As String = "TimeSyncServerConn"

    ''' <summary>
    ''' Six value names hold the proxy address, credentials, port and two on/off choices.
    ''' </summary>
    Public Const CV_247_REG_PROXY_ADDRESS As String = "proxyAddress"
    Public Const CV_247_REG_PROXY_PASS As String = "proxyPass"
    Public Const CV_247_REG_PROXY_USER As String = "proxyUser"
    Public Const CV_247_REG_PROXY_PORT As String = "proxyPort"
    Public Const CV_247_REG_PROXY_AUTO As String = "useAutoProxy"
    Public Const CV_247_REG_PROXY_IN_USE As String = "useProxyServer"

    ''' <summary>
    ''' These are further registry value names for service, recording and reception settings.
    ''' </summary>
    Public Const CV_247_REG_TIME_SERVER_ADDR As String = "TimeServerAddress"
    Public Const CV_247_REG_START_ERROR As String = "ServiceStartError"
    Public Const CV_247_REG_RECORD_FORMAT As String = "RecordFormat"
    Public Const CV_247_REG_DvbtTeletext As String = "DvbtTeletext"
    Public Const CV_247_REG_DvbSubtitleFormat As String = "DVBSubtitleFormat"
    Public Const CV_247_REG_InternetConnection As String = "InternetConnection"
    Public Const CV_247_REG_TVRECEPTION As String = "TVReception"
    Public Const CV_247_REG_ADVANCED_TS_RECORD As String = "RTIndexing"
    Public Const CV_247_REG_ENABLE_HD As String = "EnableHD"

    'Following constants are related to CheckListBox
    Public Const CHK_LIST_NO_COUNTRY_CODE_KEY As Int16 = 1
    ''' <summary>
    ''' Keys 1 to 5 pair with the five _VALUE messages below in the same order. For example, key 4
    ''' goes with CHK_LIST_TEST_FAILED_VALUE.
    ''' </summary>
    Public Const CHK_LIST_NO_TIME_SERVER_KEY As Int16 = 2
    Public Const CHK_LIST_NOT_TESTED_KEY As Int16 = 3
    Public Const CHK_LIST_TEST_FAILED_KEY As Int16 = 4
    Public Const CHK_LIST_UDTS_NO_ADDR_KEY As Int16 = 5

    ''' <summary>
    ''' The messages appear in the same order as the keys above. Adding an entry means adding both a
    ''' key and a value.
    ''' </summary>
    Public Const CHK_LIST_NO_COUNTRY_CODE_VALUE As String = "No country code selected."
    Public Const CHK_LIST_NO_TIME_SERVER_VALUE As String = "No time server selected."
    Public Const CHK_LIST_NOT_TESTED_VALUE As String = "Sycnronizing with time server is not tested."
    ''' <summary>
    ''' The two CRLFs put a blank line between the two sentences.
    ''' </summary>
    Public Const CHK_LIST_TEST_FAILED_VALUE As String = "Coudld not sycnronize with the selected time server." & ControlChars.CrLf & ControlChars.CrLf & _
                                                        "Please select another time server to synchronize with."
    ''' <summary>
    ''' This is message 5, shown when the User Defined time server option has no address.
    ''' </summary>
    Public Const CHK_LIST_UDTS_NO_ADDR_VALUE As String = "No URL or IP address is entered for User Defined Time Server."

    ''' <summary>
    ''' ".ani" is the Windows animated cursor format.
    ''' </summary>
    Public Const BYSY_CURSOR_FILE As String = "appstar3.ani"

    ''' <summary>
    ''' The leading space separates this from any text placed before it. It ends with two CRLFs so a
    ''' list of servers can follow on its own lines. Port 123 is the NTP port.
    ''' </summary>
    Public Const WTS_SYNC_ERROR As String = " detected an error whilst synchronizing with time server. " & _
                                            "Please contact your IT adminstrator to check that the ElvaRia 24-7 " & _
                                             "can access one of following Internet time servers on port 123." & ControlChars.CrLf & ControlChars.CrLf
    ''' <summary>
    ''' This is the name text "CountryCode". The stored number must be 61, 64 or 44 for
    ''' CV247CultureInfo.IsCountryCodeSupported to return True.
    ''' </summary>
    Public Const CV_247_COUNTRY_CODE As String = "CountryCode"

    ''' <summary>
    ''' This is a Long even though the value is small.
    ''' </summary>
    Public Const MAX_EPG_SCAN_FAILURE As Long = 5

    ''' <summary>
    ''' The maximum number of sub-channels is 6, and the tuner signal file lifetime is 7 days.
    ''' </summary>
    Public Const MAX_SUPPORT_SUB_CHANNELS As Integer = 6
    Public Const TUNER_SIGNAL_FILE_CREATED_DAYS As Integer = 7

    ''' <summary>
    ''' 4 * 1024 * 1024 = 4,194,304 bytes.
    ''' </summary>
    Public Const MAX_WRITE_BUFFER_SIZE As Long = 4 * 1024 * 1024
    ''' <summary>
    ''' This is 2^32. High 32-bit word * 4294967296 + low word gives the 64-bit value; for example,
    ''' high 1 and low 5 give 4,294,967,301.
    ''' </summary>
    Public Const OFFSET_4 As Double = 4294967296.0R
    ''' <summary>
    ''' 2 * 1000 = 2,000. It uses 1000, unlike MAX_WRITE_BUFFER_SIZE, which multiplies by 1024.
    ''' </summary>
    Public Const FILE_CLEANUP_THRESHHOLD_SIZE As Integer = 2 * 1000
    ''' <summary>
    ''' Ten million 100-ns ticks make one second: 10,000,000 * 100 ns = 1 s.
    ''' </summary>
    Public Const ONE_HUNDRED_NANO_SECOND As Long = 10000000

    ''' <summary>
    ''' The leading dot means that appending this to "app.exe" gives "app.exe.manifest".
    ''' </summary>
    Public Const MANIFEST_EXTENSION As String = ".manifest"

    ''' <summary>
    ''' 1,800,000 ms.
    ''' </summary>
    Public Const UPGRADE_PROCESS_TIMEOUT As Integer = 30 * 60 * 1000  '30 minutes

    ''' <summary>
    ''' A value of 1,000, which is one second if it is read as milliseconds like the timeouts below.
    ''' </summary>
    Public Const THREAD_WAIT_TIME_SHORT As Integer = 1000

    ''' <summary>
    ''' 180,000 ms, or 3 minutes. It is declared without As, unlike its neighbours.
    ''' </summary>
    Public Const MAX_RECORD_SERVICE_STOP_TIME_OUT = 180 * 1000
    ''' <summary>
    ''' 300,000 ms, or 5 minutes. These timeouts are Long, so methods taking Int32 milliseconds need
    ''' a conversion; ACQUIRE_RW_LOCK_TIME_OUT is already Integer.
    ''' </summary>
    Public Const WAIT_FOR_EPG_SCAN_TIME_OUT As Long = 300 * 1000
    ''' <summary>
    ''' 20 * 60 * 1000 = 1,200,000 ms.
    ''' </summary>
    Public Const WAIT_FOR_MHEG5_EPG_SCAN_TIME_OUT As Long = 20 * 60 * 1000 ' 20 minutes
    ''' <summary>
    ''' 20,000 ms, or 20 seconds.
    ''' </summary>
    Public Const CAPTURE_XML_MUTEX_TIME_OUT As Long = 20 * 1000
    ''' <summary>
    ''' 120,000 ms, or 2 minutes.
    ''' </summary>
    Public Const STOP_SRT_INDEX_TIME_OUT As Long = 2 * 60 * 1000
    ''' <summary>
    ''' 10,000 ms, or 10 seconds.
    ''' </summary>
    Public Const GET_DVBT_RECEPTION_TIME_OUT As Long = 10 * 1000
    ''' <summary>
    ''' 10,000 ms, the same value as the reception timeout, but typed Integer.
    ''' </summary>
    Public Const ACQUIRE_RW_LOCK_TIME_OUT As Integer = 10 * 1000
    ''' <summary>
    ''' This is 60,000 ms, and the next is 90,000 ms.
    ''' </summary>
    Public Const WAIT_FOR_DISPOSE_CAPTURE_PROCESS As Long = 60 * 1000
    Public Const WAIT_FOR_DISPOSE_TUNER As Long = 90 * 1000

    ''' <summary>
    ''' 30,000 ms, typed Integer like ACQUIRE_RW_LOCK_TIME_OUT.
    ''' </summary>
    Public Const FILE_CLEANUP_TIMER_INTERVAL As Integer = 30 * 1000  'Timer Interval is 30 seconds

    ''' <summary>
    ''' This is a text placeholder that stands for the absence of a channel.
    ''' </summary>
    Public Const NO_CHANNEL As String = "No Channel"
    ' Recording Tuner1-Tuner6 (SD)
    Public Const TUNER1_REC_DIR As String = "D:\TalmeNexT1\"
    ''' <summary>
    ''' Each tuner has its own drive, stepping one letter from D. For example, tuner 2 uses E and
    ''' tuner 4 uses G.
    ''' </summary>
    Public Const TUNER2_REC_DIR As String = "E:\TalmeNexT2\"
    Public Const TUNER3_REC_DIR As String = "F:\TalmeNexT3\"
    Public Const TUNER4_REC_DIR As String = "G:\TalmeNexT4\"
    Public Const TUNER5_REC_DIR As String = "H:\TalmeNexT5\"
    Public Const TUNER6_REC_DIR As String = "I:\TalmeNexT6\"
    ' Recording Tuner1-Tuner6 (HD)
    Public Const TUNER1_REC_DIR_HD As String = "D:\TalmeNexT1\HD\"
    Public Const TUNER2_REC_DIR_HD As String = "E:\TalmeNexT2\HD\"
    Public Const TUNER3_REC_DIR_HD As String = "F:\TalmeNexT3\HD\"
    Public Const TUNER4_REC_DIR_HD As String = "G:\TalmeNexT4\HD\"
    Public Const TUNER5_REC_DIR_HD As String = "H:\TalmeNexT5\HD\"
    Public Const TUNER6_REC_DIR_HD As String = "I:\TalmeNexT6\HD\"

    ''' <summary>
    ''' Must equal the last folder in each TUNERn_REC_DIR_HD path.
    ''' </summary>
    Public Const HD_SUB_FILDER_NAME As String = "HD"


    ''' <summary>
    ''' The category name given to log entries from the utility.
    ''' </summary>
    Public Const UTILITY_LOG_CATEGORY_NAME As String = "ElvaRia Utility"

    ''' <summary>TV classification ratings of each country, as the EPG gives them.</summary>
    Public Shared ReadOnly AUS_VIDEORATINGS As String() = {"P", "C", "G", "PG", "M", "MA15+", "AV15+", "R18+"}
    ''' <summary>
    ''' ReadOnly fixes only the array reference. Any caller can still overwrite an element, and that
    ''' change would be seen by every other user of the array.
    ''' </summary>
    Public Shared ReadOnly NZL_VIDEORATINGS As String() = {"G", "PGR", "AO", "M", "R13", "R15", "R16", "R18"}
    ''' <summary>
    ''' There are five UK ratings, given as the EPG's strings.
    ''' </summary>
    Public Shared ReadOnly GBR_VIDEORATINGS As String() = {"U", "PG", "12", "15", "18"}
    ''' <summary>
    ''' There is no ZAF country code, culture or site in this class, and SetCulture does not
    ''' recognise a ZAF code.
    ''' </summary>
    Public Shared ReadOnly ZAF_VIDEORATINGS As String() = {"A", "PG", "7-9PG", "10-12PG", "13", "16", "18"}
End Class
End Namespace
