' Declares part of a Windows Forms window: native window calls, the designer-managed component
' container and its disposal, fixed pixel and time constants, and the state fields the form's
' other parts work on. Many pixel constants are consistent with each other. For example, each bar
' spans 516 pixels from x=20 to x=536, and the buttons travel 504 pixels. The only public surface
' here is the ShowFinderClosed event, the LogWriter field and the RecordingTag property.
#Region " Imports "

Imports CaptureAndConvert.VelreZa
Imports System.Xml
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Components.FootpedalLibrary
Imports ElvariaConverter.AppConfiguration
Imports System.Drawing.Imaging
Imports System.Threading
Imports Lucene.Net.Analysis.Standard
Imports Lucene.Net.Documents
Imports Lucene.Net.Index


#End Region

Partial Public Class ShowFinder
    Inherits Form
#Region " Win32 API "
    ''' <summary>
    ''' The FLASHWINFO structure is passed ByRef so the native function receives a pointer to it, as
    ''' the Win32 signature requires.
    ''' </summary>
    Private Declare Function FlashWindowEx Lib "user32.dll" (ByRef pwfi As FLASHWINFO) As Short
    ''' <summary>
    ''' Auto lets the runtime choose the ANSI or Unicode export of SendMessage; the return value is
    ''' whatever the target window's handler returns for the message.
    ''' </summary>
    Public Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
#End Region

#Region " Controls "

    Private components As System.ComponentModel.IContainer
    Private WithEvents pbLogo As System.Windows.Forms.PictureBox
    Private WithEvents imgLstHandle As System.Windows.Forms.ImageList
    Friend WithEvents ChaptersListView1 As ElvaRia.Components.MediaEditor.ChaptersListView
    Friend WithEvents CV247Button1 As CV247Button

    ''' <summary>
    ''' Components are released only when disposing is True, meaning an explicit Dispose call rather
    ''' than finalization; the base call must still run in both cases to release the window handle.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Constants "

    ''' <summary>
    ''' The value is in 100-nanosecond ticks: 5,000,000 × 100 ns = 0.5 s.
    ''' </summary>
    Private Const MINIMAL_TIME_STEP As Double = 5000000.0# '.5 seconds
    Private Const SPLIT_LABEL_WIDTH As Integer = 1
    Private Const TIME_ACCURACY As Integer = 4 '10^-4 second
    Private Const MINOR_DIFFERENCE As Double = 0.000001

    ''' <summary>
    ''' Matches both bar extents: 536 − 20 = 516 for ORANGEBARPICTUREBOX and showBar, and it equals
    ''' SHOW_BAR_WIDTH.
    ''' </summary>
    Private Const BAR_WIDTH As Integer = 516
    ''' <summary>
    ''' Matches the show bar's vertical extent: 485 − 467 = 18.
    ''' </summary>
    Private Const BAR_HEIGHT As Integer = 18

    Private Const DEFAULT_TITLE_DISPLAY_MEMBER As String = "DisplayText"

    Private Const DEFAULT_TIMESTAMP_VALUE As String = "0"

    Private Const EPG_FILE_POSTFIX As String = "_EPG"
    Private Const XML_FILE_EXTENSION As String = ".xml"

    Private Const ORANGEBARPICTUREBOX_LEFT As Integer = 20
    Private Const ORANGEBARPICTUREBOX_RIGHT As Integer = 536
    Private Const ORANGEBARPICTUREBOX_TOP As Integer = 363

    ''' <summary>
    ''' The button ranges are each 504 wide (518 − 14 and 530 − 26), which equals BAR_WIDTH2.
    ''' </summary>
    Private Const LEFT_BUTTON_LEFT As Integer = 14
    Private Const LEFT_BUTTON_RIGHT As Integer = 518

    Private Const RIGHT_BUTTON_LEFT As Integer = 26
    Private Const RIGHT_BUTTON_RIGHT As Integer = 530

    ''' <summary>
    ''' Spans 530 − 14 = 516, the same as BAR_WIDTH.
    ''' </summary>
    Private Const showBarBtn_LEFT As Integer = 14
    Private Const showBarBtn_RIGHT As Integer = 530

    Private Const showBar_LEFT As Integer = 20
    Private Const showBar_RIGHT As Integer = 536
    Private Const showBar_TOP As Integer = 467
    Private Const showBar_BOTTOM As Integer = 485
    Private Const chapter_selection_LEFT As Integer = 23
    Private Const chapter_selection_RIGHT As Integer = 533

    Private Const BAR_WIDTH2 As Integer = 504

    ''' <summary>
    ''' Counts the pixel positions inclusively: 529 − 20 + 1 = 510.
    ''' </summary>
    Private Const SPLICE_POINTS_RANGE As Integer = 510  'from 20 to 529

    Private Const SHOW_BAR_WIDTH As Integer = 516

    Private Const MINIMUM_BTN_DISTANCE As Integer = 12
    ''' <summary>
    ''' The upper limit equals the full bar width of 516.
    ''' </summary>
    Private Const MAXIMUM_BTN_DISTANCE As Integer = 516

    ''' <summary>
    ''' Both time-label ranges span 468 − 14 = 454 pixels.
    ''' </summary>
    Private Const showBarCurrentTimeLabel_LEFT As Integer = 14
    Private Const showBarCurrentTimeLabel_RIGHT As Integer = 468

    Private Const orangeBarTimeLabel_LEFT As Integer = 14
    Private Const orangeBarTimeLabel_RIGHT As Integer = 468

#End Region

#Region " Player "

    Private player As CVEditPlayer 

#End Region

#Region " Members "

    Public Event ShowFinderClosed As EventHandler

    Private frmParent As MainForm

    Private strSubChannel As String
    Private orgStartTime As Date
    Private orgTcqTag As TCQTag

    Private lngSeekTime As Long

    Private ButtonClicked As ButtonClickStatus

    Private cntAction As CurrentAction


    Private arrSplicePointRefTimes As List(Of Long)
    Private splicePointLabels As List(Of Label)
    Private arrDesiredChapters As List(Of Boolean)
    Private selectedChapters As List(Of PictureBox)

    Private selectedSplicePointLabels As List(Of Label)

    Private clrSelectedSection As Color
    Private clrBreakPoint As Color


    Private ziPen As Pen

    Private navigatePicLocationY As Integer

    Private navigateFrameList As ArrayList

    Private lpEpgInfo As EPG

    Private showID As Long

    Private _okBtnClicked As Boolean

    Private _customerName As String

    Private mEqTag As EQTag
    ''' <summary>The recording being edited; the main window saves the show against it.</summary>
    Friend ReadOnly Property RecordingTag As EQTag
        Get
            Return mEqTag
        End Get
    End Property


    Private WithEvents SubtitleEditorProcess As System.Diagnostics.Process
    Private _cv247Host As CV247Host


#End Region

#Region " Log Writer "
    Public LogWriter As TextWriterTraceListener
#End Region

    Private showAutoSegmentOption As Boolean


    Private selectedSubChannel As SubChannel

    Private _DeactiveTime As DateTime

    Private _TunerFriendlyID As Byte

    Dim _editorController As ElvaRia.Components.MediaEditor.MediaEditController

    Private ctrlSubtitleEditor As SubtitleManagerController
    ''' <summary>
    ''' WM_ACTIVATEAPP is the Win32 message a window receives when activation moves to or from a
    ''' different application.
    ''' </summary>
    Private Const WM_ACTIVATEAPP As Integer = &H1C


    ''' <summary>
    ''' Because the field is Shared, one lock object serves every ShowFinder instance, so locking on
    ''' it also excludes other open instances, not just other threads of this form.
    ''' </summary>
    Private Shared greenBarNavigateLock As Object = New Object()

End Class
