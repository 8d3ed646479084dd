' Holds the main window's state and its few hooks into Windows and the service model. GetService
' answers service lookups by forwarding them to an optional ServiceContainer. The rest is storage:
' names of the assemblies the form imports, the last start and stop values, threads and wait
' handles for conversion work, status icons, and the column positions of the transcode table.
' Win32 declarations give access to locale data, window messaging and registered message IDs.
Imports System.Text
Imports System.ComponentModel

Imports OBLETRA.Mediums
Imports CaptureAndConvert
Imports ElvaRia.Components.DVRUtility

Imports XPTable
Imports XPTable.Models
Imports XPTable.Editors
Imports XPTable.Renderers
Imports XPTable.Events
Imports Lucene.Net
Imports Lucene.Net.Documents
Imports Lucene.Net.Search
Imports System.Collections.Generic

Partial Public Class MainForm
    Inherits Form
    Implements IServiceProvider

    Dim services As System.ComponentModel.Design.ServiceContainer

    ''' <summary>
    ''' Returns Nothing while the container is unset, so callers get Nothing rather than a
    ''' NullReferenceException. Once it is set, lookup goes to ServiceContainer, which also returns
    ''' Nothing for a type that was never added.
    ''' </summary>
    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        If services Is Nothing Then
            Return Nothing
        Else
            Return services.GetService(serviceType)
        End If
    End Function

    ''' <summary>
    ''' Const declarations without an As clause take String as their type from the literal they
    ''' hold.
    ''' </summary>
    Private Const Convert_DLL = "CaptureAndConvert.dll"
    Private Const XP_TBL_DLL = "XPTable.dll"
    Private Const CV_PROXY_DLL = "ZalroNex.dll"
    Private Const CV_247_UTILITY_DLL = "ElvaRia.Components.DVRUtility.dll"
    Private Const CV_247_LUCENE_DLL = "Lucene.Net.dll"

    ''' <summary>
    ''' Start and stop times and dates are kept as text, so any comparison or time arithmetic on
    ''' them needs parsing first.
    ''' </summary>
    Private lastStartTime As String
    Private lastStartDate As String
    Private lastStopTime As String
    Private lastStopDate As String
    Private lastSubChannel As String

    Public Property LogWriter() As System.Diagnostics.TextWriterTraceListener
        Get
            Return _LogWriter
        End Get
        Set(ByVal Value As System.Diagnostics.TextWriterTraceListener)
            _LogWriter = Value
        End Set
    End Property
    Private _LogWriter As System.Diagnostics.TextWriterTraceListener

    Private _CV247HostList As New List(Of CV247Host)
    Private Property CV247HostList() As List(Of CV247Host)
        Get
            Return _CV247HostList
        End Get
        Set(ByVal value As List(Of CV247Host))
            _CV247HostList = value
        End Set
    End Property

    Private transcodeForAShowThread As Threading.Thread
    Private globalTCQueueWatchThread As Threading.Thread
    ''' <summary>
    ''' A ManualResetEvent stays signalled until it is reset, so every thread waiting on it is
    ''' released. The AutoResetEvent below resets itself after releasing one waiter.
    ''' </summary>
    Private convertThreadStartedEvent As Threading.ManualResetEvent
    Private progressForAShowThreadStartedEvent As Threading.ManualResetEvent
    Private timeSignal As Threading.AutoResetEvent
    Private isExit As Boolean
    Private selectedSubChannel As SubChannel
    Private sourceVideoFilePath As String

    Private convertQueueList As ArrayList
    Private animatingConversionQueuePanel As AnimatingConversionQueuePanelOpts

    'Progress for a show local variables
    Friend curVideoConversionProgress As Integer
    Friend iconImageList As ImageList

    Private exitProgressForAShowMonitorThread As Boolean
    Private cnvStartTime As DateTime

    Private Const DAMAGED_FILE_LOG As String = "TranscodeErrorFiles.txt"

    ''' <summary>
    ''' Zero-based cell positions in a transcode table row, in display order. If the columns are
    ''' reordered, these numbers must move with them: the status cell is the fourth column, at index
    ''' 3.
    ''' </summary>
    Friend Const TRANSCODE_TBL_SUBMIT_INDEX As Integer = 0
    Friend Const TRANSCODE_TBL_TITLE_INDEX As Integer = 1
    Friend Const TRANSCODE_TBL_CUSTOMER_INDEX As Integer = 2
    Friend Const TRANSCODE_TBL_STATUS_INDEX As Integer = 3
    Friend Const TRANSCODE_TBL_PROGRESS_INDEX As Integer = 4
    Friend Const TRANSCODE_TBL_ACTION_INDEX As Integer = 5
    Friend Const TRANSCODE_TBL_ERROR_INDEX As Integer = 6

    Private svrIP As String

    Private _videoEncoder As VideoEncoder
    Private sharedFolderForm As SharedFolderCheckForm

    Private transcodeErrorIcon As Bitmap

    Private submitShowEnabledIcon As Bitmap
    Private submitShowDisabledIcon As Bitmap

    Private srtImportingErrorIcon As Bitmap

    Private goodRecordedFileIcon As Bitmap
    Private missingRecordedFileIcon As Bitmap
    Private interruptedReordedFileIcon As Bitmap
    Private fakeRecordedFileIcon As Bitmap

    Private _assemblyVersion As Version
    Private isEarlierVersion As Boolean
    Private isDebugOn As Boolean
    Private is247CaptureXmlFileValid As Boolean

    Friend _culture As _247Culture
    Private importedVideoChapterIDList As ArrayList
    Private largestLocalShowID As Long

    Private disableActionRowID As Long
    Private _disableTranscodeForAShowTableContextMenu As Boolean
    Private _247UtilityDllLocateError As String

    Private _startupLogFile As String

    Private _isStartUpError As Boolean

    Private _searchtext As String
    Private blSearchInResults As Boolean
    ''' <summary>
    ''' Stays Nothing until an array is assigned, so code that reads it must check for that before
    ''' using its length.
    ''' </summary>
    Private _aviSpliceOffsetPoints() As Long

    Friend WithEvents convertDropDownMenu As ContextMenuStrip
    Friend WithEvents miImport As ToolStripMenuItem
    Friend WithEvents conMenuSearch As ContextMenuStrip
    Friend WithEvents toolStripMenuASC As ToolStripMenuItem
    Friend WithEvents toolStripMenuDES As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemTitle As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemBroadcastDate As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemChannel As ToolStripMenuItem
    Friend WithEvents pictureBoxOrderBy As PictureBox
    Friend WithEvents TranscodeForAShowContextMenu As ContextMenuStrip
    Friend WithEvents EditShowToolStripMenuItem As ToolStripMenuItem

    Private WM_247IPH As Integer

    Private WM_247IPL As Integer

    Dim _sortHandler As CustomOrderedHits.CustomSortHandle

    Private lastDeviceSearchPanel As Panel

    Private blSearching As Boolean
    Private _searchRoot As Object

#Region "Enable callback"
    ''' <summary>
    ''' On success, fills data with at most dataSize characters, including the terminating null, and
    ''' returns the count written. It returns 0 on failure. With CharSet.Auto the Unicode entry
    ''' point is used on NT-based Windows.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    <System.Security.SuppressUnmanagedCodeSecurity()> _
    <System.Security.SecurityCritical()> _
    Friend Shared Function GetLocaleInfo(ByVal locale As Integer, ByVal type As Integer, <System.Runtime.InteropServices.Out()> ByVal data As System.Text.StringBuilder, ByVal dataSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' Blocks until the target window's procedure has handled the message, then returns that
    ''' procedure's result. Because of that, calling it against a window on a busy or hung thread
    ''' stalls the caller.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Gives the same ID for the same string to every process in the session, in the range
    ''' &amp;HC000 to &amp;HFFFF, and 0 on failure. This lets separate programs agree on a private
    ''' message.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Public Shared Function RegisterWindowMessage(ByVal msg As String) As Integer
    End Function
#End Region

    Private isLivePreviewOpened As Boolean

#Region " Windows Form Designer generated code "

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

End Class
