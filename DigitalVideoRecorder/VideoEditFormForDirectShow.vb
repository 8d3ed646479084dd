#Region "Imports"

Imports ElvaRia.Components
Imports ElvaRia.Components.DVRUtility
Imports CaptureAndConvert
Imports ElvaRia.CvControls
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Xml.XPath

#End Region

Partial Public Class VideoEditFormForDirectShow
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that methods with Handles clauses on these fields are attached
    ''' automatically. Assigning another control to one of these fields detaches those handlers from
    ''' the old control and attaches them to the new one.
    ''' </summary>
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents ButtonInput As System.Windows.Forms.Button
    Private WithEvents TextBoxInput As System.Windows.Forms.TextBox
    Private WithEvents chapterNameColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents startFrameColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents endFrameColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents ListViewChapterSplitTimes As ChapterSplitTimesListView
    Private WithEvents ButtonInsertSplit As System.Windows.Forms.Button
    Private WithEvents ButtonDeleteSplit As System.Windows.Forms.Button
    Private WithEvents ButtonSaveChapters As System.Windows.Forms.Button
    Private WithEvents ButtonAutoSplit As System.Windows.Forms.Button
    Private WithEvents GroupBoxVideoInfo As System.Windows.Forms.GroupBox
    Private WithEvents LabelVideoCurTime As System.Windows.Forms.Label
    Private WithEvents LabelVideoCurFrame As System.Windows.Forms.Label
    Private WithEvents LabelVideoCurFrameValue As System.Windows.Forms.Label
    Private WithEvents LabelVideoCurTimeValue As System.Windows.Forms.Label
    Private WithEvents LabelTotalTimeValue As System.Windows.Forms.Label
    Private WithEvents LabelTotalTime As System.Windows.Forms.Label
    Private WithEvents LabelFirstFrame As System.Windows.Forms.Label
    Private WithEvents LabelLastFrame As System.Windows.Forms.Label
    Private WithEvents LabelCurrentChapName As System.Windows.Forms.Label
    Private WithEvents LabelChapterMarkerBar As System.Windows.Forms.Label
    Private WithEvents LabelCurrentChapNameValue As System.Windows.Forms.Label
    Private WithEvents ButtonSwitch As System.Windows.Forms.Button
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so this timer and the others below can
    ''' update controls directly without Invoke. A slow Tick handler stalls the whole form while it
    ''' runs.
    ''' </summary>
    Private WithEvents TimerKeysPressed As System.Windows.Forms.Timer
    Private WithEvents grpVideoPreview As System.Windows.Forms.GroupBox
    Private WithEvents grpChapterSummary As System.Windows.Forms.GroupBox
    Private WithEvents skipToHourTextBox As System.Windows.Forms.TextBox
    Private WithEvents skipToSecondTextBox As System.Windows.Forms.TextBox
    Private WithEvents skipToButton As System.Windows.Forms.Button
    Private WithEvents skipToMinuteTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents grpVideoSummary As System.Windows.Forms.GroupBox
    Friend WithEvents lblSeries As System.Windows.Forms.Label
    Friend WithEvents txtSeries As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblRating As System.Windows.Forms.Label
    Friend WithEvents cmbRating As System.Windows.Forms.ComboBox
    Friend WithEvents txtChannel As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents lblBroadcastDate As System.Windows.Forms.Label
    Friend WithEvents txtCreator As System.Windows.Forms.TextBox
    Friend WithEvents lblCreator As System.Windows.Forms.Label
    Friend WithEvents txtProductionYear As System.Windows.Forms.TextBox
    Friend WithEvents lblProductionYear As System.Windows.Forms.Label
    Friend WithEvents txtBroadcastDate As System.Windows.Forms.TextBox
    Friend WithEvents mncBroadcastDate As System.Windows.Forms.MonthCalendar

#Region "Private Members"
    ''' <summary>
    ''' Number of 100-nanosecond units in one second, the time unit DirectShow positions use. For
    ''' example, 1 min 30 s is 90 × 10,000,000 = 900,000,000 units.
    ''' </summary>
    Private Const ONE_HUNDRED_NANO_SECS As Long = 10000000L
    Private Const MINIMAL_TIME_STEP As Double = 0.5
    Private Const POS_BUTTON_LEFT As Integer = 16
    Private Const POS_BUTTON_RIGHT As Integer = 428
    Private Const NAVIGATE_PIC_WIDTH As Integer = 47
    Private Const NAVIGATE_PIC_HEIGHT As Integer = 32
    Private Const DEFAULT_BROADCAST_DATE_MESSAGE As String = "When did this video air?"
    Private chapterRefTimes As New List(Of Long)

    ''' <summary>
    ''' Holds items as Object, so every read needs a cast, and an item of the wrong type only fails
    ''' at that cast.
    ''' </summary>
    Private splitMarkers As New ArrayList
    Private outputLocation As String
    Private fileList() As String

    Private findFileAttempt As Integer

    Private player As CaptureAndConvert.VelreZa.CVEditPlayer
    Private videofilename As String


    'split video source type: 0--scheduled TV record, 1--local video file load
    Private sourceType As Integer

    'the scheduled TV record information data xml file path
    Private datafilePath As String

    Private sliderDragState As Boolean
    Private chapterSliderDragState As Boolean

    Private currentChapterStart As Long
    Private currentChapterEnd As Long

    Private userClickedChapterSplitBox As Boolean

    'hold 3 images for NaviGate
    Private currentFrames() As Bitmap

    'use for navigatePic move to current position when chapter state label change
    Private navigateFrameList As ArrayList
    Private navigatePicLocationY As Integer

    'use for import condition when NaviGate moving
    Private fadedIn As Boolean

    'use for calculate interval time of fade in
    Private imageIndex As Integer
    Private fadedInPictyStayCount As Integer

    ' these values are not used anymore, but we're keeping 
    ' them here for a little bit just in case.
    '
    'these values init from NAVIGATE_PIC_TOP_POS_Y and NAVIGATE_PIC_LEFT_POS_X, but will be change base on the users screen resolution.
    'pos X is currently controlled by the slider's position, but should probably change over to using these defaults.
    Private NAVIGATE_PIC_TOP_POS_Y As Integer
    Private NAVIGATE_PIC_LEFT_POS_X As Integer

    Private _showNavigateTooltip As CBalloonToolTip

    'record cureenPosButton last time X position, avoid focus on chapterCurrentPosButton can not move back scale
    Private _currentPosBtnLastXPosition As Integer
    Private _chapterCurrentPosBtnLastXPosition As Integer

    'customNamedItems contains a mapping between the item name and a value 
    'to store in the database.  

    Private customNamedItems As New Hashtable

    Private _libraryDataPath As String   'contains a reference to the path of the library.  We'll read the 
    ' userandmachine.config file to obtain this.
    Private _userCancellation As Boolean

    ''' <remarks>added to support autosegment functionality on the 'lite' version user interface.</remarks>
    Private showAutoSegmentOption As Boolean
    ''' <remarks>added to support autosegment functionality.</remarks>
    Private _tunerFriendly As Byte

#End Region

    ''' <summary>
    ''' Designer components are released only when disposing is True. When it is False the call
    ''' comes from the finalizer, and other managed objects may already be finalized and must not be
    ''' touched. The base call is unconditional so the form's own handle and controls are released
    ''' in both cases.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' AndAlso skips the Dispose call when the container is Nothing, which is the case when the
        ' form has no designer components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
