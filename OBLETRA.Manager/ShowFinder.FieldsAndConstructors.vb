' Holds the editing form's control fields, navigation and playback state, simple properties and
' its two constructors, plus a helper that splits a source string into channel and time parts.
' Each constructor runs the designer setup, then inside one Try block binds the parent form and
' tag, decides whether auto-segmenting is offered, looks up the sub channel, and fills the rating
' list and the empty chapter and splice-point lists. The first constructor starts a fresh show
' from an EQTag and a source name. The second refills the metadata fields from a TCQTag and turns
' off chapter loading. Both stop early when the tag has no file name, and any exception is logged
' and swallowed, which leaves the form partly set up.
Imports System.Data.Odbc
Imports System.ServiceProcess
Imports System.Timers
Imports System.Text
Imports System.Xml.XPath
Imports ElvaRia.Base
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.Configuration
Imports ElvaRia.PlayerComponent
Imports ZalroNex.VideoStitcher.CVVideoStitcher
Imports ElvaRia.Components.ProfileManager

Partial Public Class ShowFinder
    Inherits System.Windows.Forms.Form

#Region "form controls"

    ''' <summary>
    ''' Declared WithEvents so that handler methods on this form can attach to these controls with
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents pbEditCaption As PictureBox
    Private WithEvents pnlVideoDetails As Panel
    Private WithEvents DetailsTab As cv247TabControl
    Private WithEvents VideoDetailsPage As TabPage
    Private WithEvents plShowDetails As cv247Panel
    Private WithEvents subtitlesLabel As Label
    Private WithEvents cmbTitle As cv247ComboBox
    Private WithEvents txtProductionYear As cv247TextBox
    Private WithEvents lblProductionYear As Label
    Private WithEvents lblTitle As Label
    Private WithEvents cmbRating As cv247ComboBox
    Private WithEvents txtSource As cv247TextBox
    Private WithEvents txtDescription As cv247TextBox
    Private WithEvents lblSource As Label
    Private WithEvents lblDescription As Label
    Private WithEvents lblRating As Label
    Private WithEvents ChaptersTabPage As TabPage
    Private WithEvents pnlListEdit As Panel
    Private WithEvents btnAutoSegment As cv247Button
    Private WithEvents autoInsertSecondsLabel As Label
    Private WithEvents autoInsertMinutesTextBox As cv247TextBox
    Private WithEvents autoInsertMinutesLabel As Label
    Private WithEvents autoInsertSecondsTextBox As cv247TextBox
    Private WithEvents btnMergeChapters As CV247Button
#End Region

    ' This event is raised when this form is closed

    Private _editButton As VideoEditButtons = VideoEditButtons.OrangeBarLeftButton
    ''' <summary>
    ''' Backed by _editButton, so the orange bar's left button is the selected edit button until
    ''' something assigns another value.
    ''' </summary>
    Private Property editButton() As VideoEditButtons
        Get
            Return _editButton
        End Get
        Set(ByVal value As VideoEditButtons)
            _editButton = value
        End Set
    End Property
    Private stepCount As Integer = 0
    Private _loadChapters As Boolean = True

    Private orangeBarStartPos As Long = 0
    Private orangeBarEndPos As Long = 0
    Private greenbarLastPlayerPosition As Long = -1
    Private blNeedResume As Boolean = False
    Private blNeedSelectShow As Boolean = True
    Private selectedSplicePointAutoAdded As Boolean = False
    ' variables to stamp the position when click on the snapshot bar
    Private tmpMouseX1 As Integer = 0
    Private tmpMouseY1 As Integer = 0
    Private tmpClickCount As Integer = 0
    Private ziX1 As Integer = 0
    Private ziY1 As Integer = 0
    Private ziX2 As Integer = 0
    Private ziY2 As Integer = 0
    Private ziMouseDown As Boolean = False
    ''' <summary>
    ''' The Unix epoch, midnight at the start of 1970.
    ''' </summary>
    Private cntEpgBaseTime As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
    ''' <summary>
    ''' A VB array bound of 14 gives 15 slots, indices 0 to 14, and every slot starts as Nothing.
    ''' </summary>
    Private currentFrames(14) As System.Drawing.Bitmap
    Private imageIndex As Integer = 0
    Private fadedIn As Boolean = False
    Private fadedInPictyStayCount As Integer = 0
    Private navigatePicOpacity As Double = 0
    Private _btnLeftPositionLastXPosition As Integer = 0
    Private _btnRightPositionLastXPosition As Integer = 0
    Private _showBarBtnLastXPosition As Integer = 0
    Private syncPointOrangebarTimer As Integer = 0
    Private syncPointGreenbarTimer As Integer = 0
    Private syncPointPlayWhileNavigate As Integer = 0
    Private syncPointShortStrokeCounting As Integer = 0
    Private shortStrokeCounter As Long = 0

    Private _VideoDuration As Long = 0
    Protected Property VideoDuration As Long
        Get
            Return _VideoDuration
        End Get
        Set(ByVal Value As Long)
            _VideoDuration = Value
        End Set
    End Property

    Private _IsRecording As Boolean = False
    Public Property IsRecording As Boolean
        Get
            Return _IsRecording
        End Get
        Set(ByVal value As Boolean)
            _IsRecording = value
        End Set
    End Property

    Private GreenbarTooltip As New CBalloonToolTip
    Private fpc As FootPedalControl = FootPedalControl.Instance()
    ''' <summary>
    ''' Reads and writes _DeactiveTime directly, with no validation.
    ''' </summary>
    Public Property DeactiveTime As DateTime
        Get
            Return _DeactiveTime
        End Get
        Set(ByVal value As DateTime)
            _DeactiveTime = value
        End Set
    End Property

    Public Property TunerFriendlyID As Byte
        Get
            Return _TunerFriendlyID
        End Get
        Set(ByVal value As Byte)
            _TunerFriendlyID = value
        End Set
    End Property
    ''' <summary>
    ''' Created together with this form, so a single AutoSegmentForm instance serves the whole life
    ''' of this ShowFinder.
    ''' </summary>
    Private _autoSegmentForm As AutoSegmentForm = New AutoSegmentForm
    Private _updateCount As Integer = 0
    Private onPlayAndSeek As Boolean = False

    ''' <summary>
    ''' Builds the form for a new show. The trimmed subChannel text becomes both strSubChannel and
    ''' the Source box text, and showID starts at 0.
    ''' </summary>
    Sub New(ByVal lpParentForm As MainForm, ByVal eTag As EQTag, ByVal subChannel As String)
        ' This call is required by the designer.
        InitializeComponent()
        Try
            ' Set the Parent Form.
            frmParent = lpParentForm
            mEqTag = eTag
            ' The config flag decides whether the auto-segment option is shown, but DABT devices
            ' always get it whatever the setting.
            showAutoSegmentOption = CConfig.Library.EnableVideoEditAutoSegment
            If (mEqTag.OBLETRA.IsDABTDevice) Then
                showAutoSegmentOption = True
            End If

            ' List.Find returns Nothing when no sub channel has this tuner ID, so
            ' selectedSubChannel may be Nothing after this call.
            TunerFriendlyID = mEqTag.TunerFriendlyID
            ' Construct the sub channel object from Tag.
            selectedSubChannel = mEqTag.OBLETRA.SubChannelList.Find(Function(p1 As SubChannel) p1.TunerFriendlyID = eTag.TunerFriendlyID)

            _cv247Host = mEqTag.OBLETRA
            InitializeComponents2()
            InitializeController()
            InitializeSubtitleEditorComponents()

            arrSplicePointRefTimes = New List(Of Long)
            splicePointLabels = New List(Of Label)
            arrDesiredChapters = New List(Of Boolean)
            ' Seeded with one False entry, so at construction this list holds one more element
            ' than arrSplicePointRefTimes, which starts empty.
            arrDesiredChapters.Add(False)
            selectedChapters = New List(Of PictureBox)
            selectedSplicePointLabels = New List(Of Label)
            'Store his start time.
            orgStartTime = New DateTime(mEqTag.StartTimeStamp)

            strSubChannel = subChannel
            strSubChannel = strSubChannel.Trim()
            txtSource.Text = strSubChannel
            cntAction = CurrentAction.None
            ResetNavigationIconsPosition()
            ' The 8 is only an initial capacity and sets no upper limit on the list.
            navigateFrameList = New ArrayList(8)
            lpEpgInfo = New EPG()
            showID = 0
            _okBtnClicked = False
            _customerName = "Local"

            ' Adds the host IP in brackets after the existing caption, with a separating space.
            ' The second constructor leaves out that space.
            Me.Text = String.Format("{0} ({1})", Me.Text, _cv247Host.HostIP)

            ' With no file name, the method returns here, so the log file, the default five-minute
            ' auto-insert interval and the tab width are never set.
            If String.IsNullOrEmpty(mEqTag.FileName) Then
                Exit Sub
            End If
            CaptureAndConvert.Utilities.Logger.AddLogFile(mEqTag.OBLETRA.LogWriter)
            autoInsertMinutesTextBox.Text = "05"
            autoInsertSecondsTextBox.Text = "00"

            ' Division binds tighter than subtraction, so this is (Width / Count) - 2. For
            ' example, 600 pixels and 3 tabs give 198. Zero tab pages give Infinity, and CInt then
            ' throws, which the Catch below absorbs.
            Dim calWidth As Integer = CInt(Me.DetailsTab.Width / Me.DetailsTab.TabPages.Count - 2)
            Me.DetailsTab.ItemSize = New Size(calWidth, DetailsTab.ItemSize.Height)
        Catch ex As Exception
            ' The GUID tags this log entry so it can be told apart from the other constructor's
            ' entry.
            ManagerLog.RecordMessage(ex, "Error occurs while initialising the ShowFinder.", "{5CDC2C12-D534-4FAD-A774-6407F7696A19}")
        End Try
    End Sub

    ' Constructor
    Public Sub New(lpParentForm As MainForm, lpTcqTag As TCQTag)

        ' This call is required by the designer.
        InitializeComponent()
        Try
            ' Set the Parent Form.
            frmParent = lpParentForm
            ' Builds the form from a TCQTag. It reuses the tag's EqTag, and the title, rating,
            ' description, year, customer, ID and seek time come from that tag.
            mEqTag = lpTcqTag.EqTag
            showAutoSegmentOption = CConfig.Library.EnableVideoEditAutoSegment
            If (mEqTag.OBLETRA.IsDABTDevice) Then
                showAutoSegmentOption = True
            End If
            TunerFriendlyID = mEqTag.TunerFriendlyID
            ' Construct the sub channel object from Tag.
            selectedSubChannel = mEqTag.OBLETRA.SubChannelList.Find( _
                                                New Predicate(Of SubChannel)( _
                                                    Function(p1) p1.TunerFriendlyID = mEqTag.TunerFriendlyID))
            ' Chapter loading is switched off only in this constructor, because the first one
            ' keeps the default of True.
            _loadChapters = False

            _cv247Host = mEqTag.OBLETRA
            InitializeComponents2()
            InitializeController()
            InitializeSubtitleEditorComponents()
            arrSplicePointRefTimes = New List(Of Long)
            splicePointLabels = New List(Of Label)
            arrDesiredChapters = New List(Of Boolean)
            arrDesiredChapters.Add(False)
            selectedChapters = New List(Of PictureBox)
            selectedSplicePointLabels = New List(Of Label)
            'Store his start time.
            orgStartTime = New DateTime(mEqTag.StartTimeStamp)

            lngSeekTime = lpTcqTag.SeekTimeStamp
            orgTcqTag = lpTcqTag
            cmbTitle.Text = lpTcqTag.VideoTitle
            cmbRating.Text = lpTcqTag.Rating
            ' Unlike the first constructor, this one does not trim the source or copy it into
            ' txtSource.
            strSubChannel = lpTcqTag.Source
            txtDescription.Text = lpTcqTag.Description
            txtProductionYear.Text = lpTcqTag.ProductionYear
            cntAction = CurrentAction.None
            ResetNavigationIconsPosition()
            navigateFrameList = New ArrayList(8)
            lpEpgInfo = New EPG()
            showID = lpTcqTag.ID
            _okBtnClicked = False
            _customerName = lpTcqTag.Customer
            Me.Text = String.Format("{0}({1})", Me.Text, _cv247Host.HostIP)
            If String.IsNullOrEmpty(mEqTag.FileName) Then
                Exit Sub
            End If

            ' Sizing and logging are done in a different order from the first constructor, but
            ' both happen only when a file name exists.
            Dim calWidth As Integer = CInt(Me.DetailsTab.Width / Me.DetailsTab.TabPages.Count - 2)

            Me.DetailsTab.ItemSize = New Size(calWidth, DetailsTab.ItemSize.Height)

            CaptureAndConvert.Utilities.Logger.AddLogFile(mEqTag.OBLETRA.LogWriter)

            autoInsertMinutesTextBox.Text = "05"
            autoInsertSecondsTextBox.Text = "00"

        Catch ex As Exception
            ManagerLog.RecordMessage(ex, "Error occurs while initialising the ShowFinder.", "{322E577F-BD7F-4b83-A4F7-9511952DC8C6}")
        End Try

    End Sub
    ''' <summary>
    ''' Splits a source string such as "Ch5 - 1-2-3 - 9:30 PM" into channel "Ch5" and time " - 1-2-3
    ''' - 9:30 PM".
    ''' </summary>
    Private Sub ExtractSource(txt As String, ByRef channel As String, ByRef time As String)
        'Some recording segments have time for each segment, some don't

        Dim matchFull As System.Text.RegularExpressions.Match
        ' The pattern must sit at the end of the string: a dash, then three groups of 1 to 4
        ' digits separated by slash or dash, then an optional "- h:mm" with an optional AM or PM.
        ' IgnoreCase lets "am" and "pm" match too.
        matchFull = System.Text.RegularExpressions.Regex.Match(txt, "\s*-\s*\d{1,4}(/|-)\d{1,4}(/|-)\d{1,4}\s*(-\s*\d{1,2}:\d{1,2}\s*(((AM)|(PM)))?)?$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If matchFull.Success Then
            ' The leading \s* belongs to the match, so spaces before the dash are left out of the
            ' channel. The returned time keeps its leading " - ".
            channel = txt.Substring(0, matchFull.Index)
            time = matchFull.Value
        Else
            ' When there is no trailing time, the whole text is taken as the channel and the time
            ' is returned empty.
            channel = txt
            time = String.Empty
        End If
    End Sub

    Private Sub InitializeComponents2()
        Me.cmbRating.Items.AddRange(Me._cv247Host.CVCulture.GetRatingsByCountry(Me._cv247Host.CVCulture.CountryCode))
    End Sub

End Class
