#Region "Imports"

'-----------------------------------------------------------------------
' Imports
'-----------------------------------------------------------------------
Imports DigitalVideoRecorder.Common
Imports CalbeVex
Imports OBLETRA


#End Region


Partial Public Class VideoEditFormForDirectShow
    Inherits System.Windows.Forms.Form

#Region " Component Designer generated code "

    ''' <summary>
    ''' Returns the tuner identifier that the constructor copies into _tunerFriendly from its
    ''' m_tunerFriendlyID argument; the form only exposes it for reading.
    ''' </summary>
    Public ReadOnly Property TunerFriendlyID() As Byte
        Get
            TunerFriendlyID = _tunerFriendly
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' Starts empty; Load copies it into txtTitle only when it is non-empty, so a caller must set
    ''' it before the form loads for the title box to be pre-filled.
    ''' </summary>
    Public Property VideoTitle() As String = String.Empty

    Public Property OutputAddXMLFileIO As System.IO.FileInfo


    Public Property CVOptimiseQueue() As CalbeVex.XmlDVROptimise.QItem

#End Region

#Region "Methods"


#Region "Constructors"



    Private advancedMode As Boolean = True

    ''' <summary>
    ''' InitializeComponent must run before anything else here because the navigation picture
    ''' geometry below reads PlayerPanel's designer size. When disableMetadataFields is True, the
    ''' metadata fields are disabled once, at construction.
    ''' </summary>
    Public Sub New(ByVal dataPath As String, ByVal m_tunerFriendlyID As Byte, ByVal m_sourcetype As Integer, Optional ByVal disableMetadataFields As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Read once from the library configuration; Load uses it to show or hide both the
        ' auto-segment menu item and its panel.
        showAutoSegmentOption = ElvaRia.Components.Configuration.CConfig.Library.EnableVideoEditAutoSegment

        _libraryDataPath = dataPath
        ' Add any initialization after the InitializeComponent() call.

        userClickedChapterSplitBox = True
        ' Holds one Bitmap array per navigation icon, in icon order. Load adds ten arrays even
        ' though the initial capacity is 8; an ArrayList grows as needed. The key handlers read
        ' indices 0 to 7.
        navigateFrameList = New ArrayList(8)
        ' The navigation picture is placed against PlayerPanel's size: its top is the panel height
        ' minus NAVIGATE_PIC_HEIGHT, and its left is half the panel width less 23.5. For a
        ' 640-pixel-wide panel the left is 320 - 23.5 = 296.5.
        navigatePicLocationY = PlayerPanel.Height
        NAVIGATE_PIC_TOP_POS_Y = PlayerPanel.Height - NAVIGATE_PIC_HEIGHT
        NAVIGATE_PIC_LEFT_POS_X = (PlayerPanel.Width / 2) - 23.5

        'Stores reference to the CBalloonToolTip used to display the navigation timestamp.
        _showNavigateTooltip = New CBalloonToolTip()

        _tunerFriendly = m_tunerFriendlyID

        sourceType = m_sourcetype

        _userCancellation = False

        ' When this flag is False the metadata fields keep their designer state.
        If disableMetadataFields Then
            DisableVideoMetadataFields()
        End If

    End Sub

#End Region

#Region "Main Form Events"

    ''' <summary>
    ''' Runs after FormClosing has already stopped the timers. It releases the player and the
    ''' fade-in timer and sets both fields to Nothing. Any exception is swallowed so that closing
    ''' always completes.
    ''' </summary>
    Private Sub VideoEditFormForDirectShow_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosed

        Try
            If Not player Is Nothing Then
                player.Dispose()
                player = Nothing
            End If
            If Not IsNothing(fadeInTimer) Then
                fadeInTimer.Enabled = False
                fadeInTimer.Dispose()
                fadeInTimer = Nothing
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' FormClosing fires before FormClosed, so the timers are stopped here while the player still
    ''' exists. This keeps a tick from reaching the player after FormClosed disposes it. The chapter
    ''' list is then saved while its controls are still alive.
    ''' </summary>
    Private Sub VideoEditFormForDirectShow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        updateSliderPositionTimer.Stop()
        updateSliderPositionTimer.Enabled = False
        updatePlayerPositionTimer.Stop()
        updatePlayerPositionTimer.Enabled = False
        fadeInTimer.Stop()
        fadeInTimer.Enabled = False
        SaveChapterization()
    End Sub

    ''' <summary>
    ''' Resets the file list and fills the broadcast date with its default message. It then loads
    ''' the ratings and gives the title box focus before the navigation frames and chapters are
    ''' loaded.
    ''' </summary>
    Private Sub VideoEditFormForDirectShow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        fileList = Nothing
        txtBroadcastDate.Text = DEFAULT_BROADCAST_DATE_MESSAGE
        PopulateRatings()
        Me.txtTitle.Select()
        Me.txtTitle.Focus()
        Me.BringToFront()

        ' For each of the ten icons in navigateIconImageList, LoadBitmapFrames fills a 15-element
        ' Bitmap array. The array is then appended to navigateFrameList, so list index n holds the
        ' frames built from image n.
        Dim bFrames() As Bitmap
        Dim convBtmpImg As New Bitmap(navigateIconImageList.Images(0))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)

        navigateFrameList.Add(bFrames)

        ' A new array is created for every icon because the list stores the array reference.
        ' Reusing one array would leave every list entry pointing at the last icon's frames.
        convBtmpImg = New Bitmap(navigateIconImageList.Images(1))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(2))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(3))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(4))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(5))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(6))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(7))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(8))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        convBtmpImg = New Bitmap(navigateIconImageList.Images(9))
        bFrames = Array.CreateInstance(GetType(Bitmap), 15)
        LoadBitmapFrames(convBtmpImg, bFrames)
        navigateFrameList.Add(bFrames)

        ' Runs after the frame lists are built; it is the counterpart of SaveChapterization, which
        ' FormClosing calls.
        LoadChapterization()

        If Not String.IsNullOrEmpty(VideoTitle) Then
            txtTitle.Text = VideoTitle
        End If

        ' Visibility of the menu item and the panel is set together in both branches, so the two
        ' never disagree.
        If showAutoSegmentOption Then
            AutoSegMenuItem.Visible = True
            pnlAutoSegment.Visible = True
        Else
            AutoSegMenuItem.Visible = False
            pnlAutoSegment.Visible = False
        End If

    End Sub

#End Region


#Region "Chapterization Events"

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so the clicked item still shows its old
    ''' state. Chapter numbers live in each item's Tag. When a box is checked, the nearest checked
    ''' item above it gives the starting number. Example: item 1 is checked with Tag 2 and the user
    ''' checks item 4. The scan visits 3, 2 and 1, finds item 1, and calls
    ''' RenameAndDisplayChapterSplits(1, 3, 4).
    ''' </summary>
    Private Sub ListViewChapterSplitTimes_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListViewChapterSplitTimes.ItemCheck
        If e.CurrentValue = CheckState.Unchecked And e.NewValue = CheckState.Checked Then
            'adding a boundary
            If userClickedChapterSplitBox Then
                Dim newItem As ListViewItem = Nothing
                ' The first row has no rows above it, so numbering starts at 1 with -1 as the
                ' preceding index.
                If e.Index = 0 Then
                    'render all start at 00:00:00
                    RenameAndDisplayChapterSplits(-1, 1, e.Index)
                Else
                    Dim i As Integer = e.Index - 1
                    Dim startPos As Boolean = True
                    While i >= 0
                        If ListViewChapterSplitTimes.Items(i).Checked Then
                            startPos = False
                            newItem = ListViewChapterSplitTimes.Items(i)
                            Exit While
                        End If
                        i -= 1
                    End While
                    ' No checked row was found above, so numbering restarts at 1. For row 0 this
                    ' passes the same preceding index, e.Index - 1 = -1, as the branch above.
                    If startPos Then
                        'Render all start at 1
                        RenameAndDisplayChapterSplits(e.Index - 1, 1, e.Index)
                    ElseIf Not IsNothing(newItem) Then
                        Dim val As Integer = CType(newItem.Tag, Integer)
                        RenameAndDisplayChapterSplits(newItem.Index, val + 1, e.Index)
                    End If
                End If
            Else
                ' A False flag marks a check set by code rather than by the user. That one event
                ' skips renumbering and re-arms the flag, so the next check is treated as a user
                ' click again; the constructor starts it at True.
                userClickedChapterSplitBox = True
            End If
        ElseIf e.CurrentValue = CheckState.Checked And e.NewValue = CheckState.Unchecked Then
            'removing the boundary
            Dim item As ListViewItem = Me.ListViewChapterSplitTimes.Items(e.Index)
            ' When a boundary is removed, its Tag number is passed on for renumbering. A custom
            ' name is kept and only a default label is cleared.
            If Not IsNothing(item) Then
                Dim val As Integer = CType(item.Tag, Integer)

                If Not IsCustomNamed(e.Index) Then
                    ListViewChapterSplitTimes.Items(e.Index).Text = ""
                End If
                RenameAndHideChapterSplits(e.Index, val)
            End If

        End If
    End Sub

    Private Sub ListViewChapterSplitTimes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewChapterSplitTimes.SelectedIndexChanged
        Try
            ' Seeking only makes sense for a single row, so an empty or multiple selection is
            ' ignored.
            If ListViewChapterSplitTimes.SelectedItems Is Nothing OrElse ListViewChapterSplitTimes.SelectedItems.Count <> 1 Then
                Return
            End If
            Dim chapterListView As ChapterSplitTimesListView = Nothing

            '100NanoSecs subItem
            Dim timeSubItem100NanoSecs As String = ListViewChapterSplitTimes.SelectedItems(0).SubItems(1).Text
            ' Sub-item 1 holds the chapter position in 100-nanosecond units, which is 10,000,000
            ' per second. If the text does not convert, the exception is swallowed and no seek
            ' happens.
            Dim time100NanoSecs As Long = CLng(timeSubItem100NanoSecs)

            'set playback timestamp to coincide with selected chapter marker.
            player.CurrentPositionIn100NanoSec = time100NanoSecs

            'Specifically handles scenario where multiple ListView chapters are sharing the same "start time".
            'Otherwise, 'updateSliderPosition' would not be able to determine which of the (possibly) two or
            'more chapter markers actually serves as the point-of-reference.
            chapterListView = CType(sender, ChapterSplitTimesListView)
            HighlightSelectedChapterByRowIndex(chapterListView.SelectedItems(0).Index)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Movable Button Events"

    ''' <summary>
    ''' Pauses playback and flags a drag of the position button, recording the button's Left at the
    ''' start. MouseUp clears the flag.
    ''' </summary>
    Private Sub currentPosButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles currentPosButton.MouseDown
        player.Pause()
        sliderDragState = True
        _currentPosBtnLastXPosition = currentPosButton.Left
    End Sub

    ''' <summary>
    ''' The toggle button's text is the only record of the play state here. A "Pause" caption means
    ''' playback was running, so it resumes after the drag. Otherwise the player stays paused from
    ''' MouseDown.
    ''' </summary>
    Private Sub currentPosButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles currentPosButton.MouseUp

        If stateToggleButton.Text = "Pause" Then
            player.Play()
        End If
        sliderDragState = False
        PlayerPanel.Update()
    End Sub

    ''' <summary>
    ''' Handles keyboard navigation for the position button. A, S, D and F step backward and H, J, K
    ''' and L step forward by the same amounts in reverse order. G toggles play state and Space
    ''' inserts a split. Each step first picks that key's icon frames into currentFrames, then calls
    ''' LeftFrameNavigate.
    ''' </summary>
    Private Sub currentPosButton_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles currentPosButton.KeyDown
        Try

            Dim isValidNavigateFrameKey As Boolean = e.KeyCode = Keys.A Or _
                                                    e.KeyCode = Keys.S Or _
                                                    e.KeyCode = Keys.D Or _
                                                    e.KeyCode = Keys.F Or _
                                                    e.KeyCode = Keys.H Or _
                                                    e.KeyCode = Keys.J Or _
                                                    e.KeyCode = Keys.K Or _
                                                    e.KeyCode = Keys.L

            Select Case e.KeyCode
                Case Keys.A
                    currentFrames = CType(navigateFrameList(0), Bitmap())
                    ' Offsets are in 100-nanosecond units: 600,000,000 is 60 seconds, 100,000,000
                    ' is 10 seconds and 5,000,000 is half a second.
                    LeftFrameNavigate(-600000000L)
                Case Keys.S
                    currentFrames = CType(navigateFrameList(1), Bitmap())
                    LeftFrameNavigate(-100000000L)
                Case Keys.D
                    currentFrames = CType(navigateFrameList(2), Bitmap())
                    LeftFrameNavigate(-ONE_HUNDRED_NANO_SECS)
                Case Keys.F
                    currentFrames = CType(navigateFrameList(3), Bitmap())
                    LeftFrameNavigate(-5000000L)
                Case Keys.G
                    PlayerToggleStateChange()
                Case Keys.H
                    currentFrames = CType(navigateFrameList(4), Bitmap())
                    LeftFrameNavigate(5000000L)
                Case Keys.J
                    currentFrames = CType(navigateFrameList(5), Bitmap())
                    LeftFrameNavigate(ONE_HUNDRED_NANO_SECS)
                Case Keys.K
                    currentFrames = CType(navigateFrameList(6), Bitmap())
                    LeftFrameNavigate(100000000L)
                Case Keys.L
                    currentFrames = CType(navigateFrameList(7), Bitmap())
                    LeftFrameNavigate(600000000L)
                Case Keys.Space
                    InsertSplit()
            End Select

        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failed step leaves the form running.
            Log("Encountered an exception in currentPosButton_KeyDown." & vbCrLf & ex.ToString())
        End Try
    End Sub

    Private Sub currentPosButton_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles currentPosButton.KeyUp

    End Sub

    ''' <summary>
    ''' Uses the same key map as currentPosButton_KeyDown. The difference is that any navigation key
    ''' first pauses an existing player and sets the toggle caption to "Play". That keeps the
    ''' caption in step with the player before the step runs.
    ''' </summary>
    Private Sub chapterCurrentPosButton_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles chapterCurrentPosButton.KeyDown

        Try
            If (e.KeyCode = Keys.A Or _
            e.KeyCode = Keys.S Or _
            e.KeyCode = Keys.D Or _
            e.KeyCode = Keys.F Or _
            e.KeyCode = Keys.H Or _
            e.KeyCode = Keys.J Or _
            e.KeyCode = Keys.K Or _
            e.KeyCode = Keys.L) AndAlso Not IsNothing(player) Then
                player.Pause()
                stateToggleButton.Text = "Play"
            End If
            ' The frame index for each key matches currentPosButton_KeyDown, so both buttons show
            ' the same icon for the same step.
            Select Case e.KeyCode
                Case Keys.A
                    currentFrames = CType(navigateFrameList(0), Bitmap())
                    LeftFrameNavigate(-600000000L)
                Case Keys.S
                    currentFrames = CType(navigateFrameList(1), Bitmap())
                    LeftFrameNavigate(-100000000L)
                Case Keys.D
                    currentFrames = CType(navigateFrameList(2), Bitmap())
                    LeftFrameNavigate(-ONE_HUNDRED_NANO_SECS)
                Case Keys.F
                    currentFrames = CType(navigateFrameList(3), Bitmap())
                    LeftFrameNavigate(-5000000L)
                Case Keys.G
                    PlayerToggleStateChange()
                Case Keys.H
                    currentFrames = CType(navigateFrameList(4), Bitmap())
                    LeftFrameNavigate(5000000L)
                Case Keys.J
                    currentFrames = CType(navigateFrameList(5), Bitmap())
                    LeftFrameNavigate(ONE_HUNDRED_NANO_SECS)
                Case Keys.K
                    currentFrames = CType(navigateFrameList(6), Bitmap())
                    LeftFrameNavigate(100000000L)
                Case Keys.L
                    currentFrames = CType(navigateFrameList(7), Bitmap())
                    LeftFrameNavigate(600000000L)
                Case Keys.Space
                    InsertSplit()
            End Select
        Catch ex As Exception
            Log("Encountered an exception in chapterCurrentPosButton_KeyDown" & vbCrLf & ex.ToString())
        End Try
    End Sub

    Private Sub chapterCurrentPosButton_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles chapterCurrentPosButton.KeyUp

    End Sub

    ''' <summary>
    ''' Drag start for the chapter slider; it mirrors currentPosButton_MouseDown but uses the
    ''' chapter drag flag and position field.
    ''' </summary>
    Private Sub chapterCurrentPosButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chapterCurrentPosButton.MouseDown
        player.Pause()
        chapterSliderDragState = True
        _chapterCurrentPosBtnLastXPosition = chapterCurrentPosButton.Left
    End Sub

    ''' <summary>
    ''' Resumes playback only if the caption reads "Pause", as the main slider does. Unlike that
    ''' handler, it does not force PlayerPanel to repaint.
    ''' </summary>
    Private Sub chapterCurrentPosButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chapterCurrentPosButton.MouseUp
        If stateToggleButton.Text = "Pause" Then
            player.Play()
        End If
        chapterSliderDragState = False

    End Sub

    ''' <summary>
    ''' Moves focus to currentPosButton before moving the slider, so later key presses go to
    ''' currentPosButton_KeyDown.
    ''' </summary>
    Private Sub LabelCurrentFrameFill_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelCurrentFrameFill.Click

        currentPosButton.Focus()
        MoveSlider()
    End Sub


    ''' <summary>
    ''' Displays the navigation tooltip balloon.
    ''' </summary>
    Private Sub LabelCurrentFrameFill_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelCurrentFrameFill.MouseHover
        ' Adds the group box's Y to the label's Y, so the balloon position is measured from the
        ' group box's container. For example, a group box at 300 and a label at 250 give 550.
        ShowNavigationToolTip(grpVideoPreview.Location.Y + LabelCurrentFrameFill.Location.Y)
    End Sub

    ''' <summary>
    ''' Hides the navigation tooltip balloon.
    ''' </summary>
    Private Sub LabelCurrentFrameFill_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelCurrentFrameFill.MouseLeave
        HideNavigationToolTip()
    End Sub




#End Region

#End Region

End Class
