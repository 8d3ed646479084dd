' Holds the state of the main library window: the menus, players, timers, service containers,
' controllers and constants that the rest of this partial class works with. The class is a Windows
' Forms form that also implements ILibraryTreeView and IServiceProvider, and its shared fields are
' visible to every instance and to outside code.
Option Strict Off
Option Explicit On

Imports ElvaRia.PlayerComponent
Imports System.ComponentModel.Design
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports DigitalVideoRecorder
Imports ElvaRia.Update
Imports ElvaRia.Library.Components
Imports ElvaRia.Data
Imports ElvaRia.Library.Components.Client

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, IServiceProvider

#Region "private variables"



#Region "Windows Form Designer"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Dim foldermenu As System.Windows.Forms.ContextMenu
    Dim menuExtractObject As System.Windows.Forms.MenuItem

#End Region


    Private embeddedMediaPlayer As SeamlessPlayerWithController

    Private audioPlayer As AxMediaPlayer.AxMediaPlayer

    ''' <summary>
    ''' A ServiceContainer stores service objects by type and returns them from GetService, which
    ''' fits the IServiceProvider contract this form implements.
    ''' </summary>
    Private services As System.ComponentModel.Design.ServiceContainer
    ''' <summary>
    ''' The format has two placeholders, so String.Format must receive two arguments or it throws
    ''' FormatException. For example, String.Format with 12 and 40 gives "...ElvaRia Online:
    ''' 12/40".
    ''' </summary>
    Const VIDEO_AUDIO_PUSHED_ONLINE_TEXT As String = "Total video and audio objects published to ElvaRia Online: {0}/{1}"
    ''' <summary>
    ''' The value is in milliseconds, the unit a System.Threading.Timer takes for its due time and
    ''' period.
    ''' </summary>
    Const UPDATE_SYNC_AUDIOVIDEO_COUNT_INTERVAL As Integer = 120000 '2 minutes interval
    ''' <summary>
    ''' Being Shared, this single reference serves every LibraryMain instance rather than one per
    ''' form.
    ''' </summary>
    Private Shared _RootForm As LibraryMain
    Private cdvrApp As DigitalVideoRecorder.CDVRMultipleCaptureDevices

    'system tray context menu
    Private menuServerOnline As System.Windows.Forms.MenuItem
    Private menuServerOffline As System.Windows.Forms.MenuItem
    Private menuExit As System.Windows.Forms.MenuItem
#End Region

#Region "Members"


#Region "Backing Fields"

    Private Const LOCALCACHEMANAGER_EXECUTABLE_NAME As String = "ElvaRiaLocalCacheManager.exe"
    ''' <summary>
    ''' This is a relative path with a backslash separator, so it needs a base directory joined in
    ''' front before it points anywhere.
    ''' </summary>
    Private Const SUBTITLE_EDITOR_VIDEO_TEMP_DIR_PATH As String = "ElvaRia\SubtitleEditor"

    Private AppPath As String
    ''' <summary>
    ''' DataPath, LibraryDatabasePath and serverIP are Public Shared, so any code can read or
    ''' overwrite them and every instance sees the same value.
    ''' </summary>
    Public Shared DataPath As String

    Public Shared LibraryDatabasePath As String
    Public Shared serverIP As String

    ''' <summary>
    ''' A System.Threading.Timer runs its callback on a thread-pool thread, so any work there that
    ''' touches this form's controls must be marshalled back with Invoke or BeginInvoke.
    ''' </summary>
    Private timerUpdateAudioVideoSyncCount As System.Threading.Timer
#End Region


#End Region

    Private node As System.Windows.Forms.TreeNode
    Private currentItem As System.Windows.Forms.ListViewItem
    Private packageImporterAsync As CVPackageImporterAsync
    Private searchFrm As SearchForm
    Private vidconvert As DESConverter.VideoConverter
    Private mpf As MergeChaptersProgressForm

    Private ctrlSubtitleEditor As SubtitleManagerController
    ''' <summary>
    ''' A Mutex belongs to the thread that acquires it, and calling ReleaseMutex from any other
    ''' thread throws.
    ''' </summary>
    Private hdlMuteDataProviderUnload As System.Threading.Mutex

#Region "Private Members for new TreeView"


    ''' <summary>
    ''' Flag to indicate whether it is refreshing library content in thread
    ''' </summary>
    Private refreshingLibraryContentInThread As Integer

#End Region


#Region "publisher"

    Private wpfUiServiceProvider As ServiceContainer
    Private frontPageContainer As System.Windows.Forms.Panel
    Private _browsingObject As Object
    ''' <summary>
    ''' A object used to monitor the library service health status periodically
    ''' </summary>
    ''' <remarks></remarks>

    Private _libraryServiceChecker As LibraryServiceHealthChecker

#End Region


#Region "Drag and drop feature - allow copy content into a folder node"
    Private HoveredItem As System.Windows.Forms.ListViewItem
#End Region

    Private Const DOWNLOAD_MENU_GAP As Integer = 0
    Private Const DOWNLOAD_MENU_HEIGHT As Integer = 36

#Region "ClickItemPosition"
    Private collectionViewController As RecordItemCollectionViewController
    Private collectionSetViewController As RecordItemCollectionSetViewController
#End Region

#Region "Validate Video File Type"
#End Region


End Class
