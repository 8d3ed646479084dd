Option Explicit On
Imports System.Windows.Forms
Imports ElvaRia.Components.MediaEditor
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.AutomatedSegmentation
Imports ZalroNex
Imports System.Threading
Imports CalbeVex
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports ElvaRia.Components.Configuration.Settings


Partial Public Class ShowFinder
    Inherits System.Windows.Forms.Form

    'Navigation pic position

    'Channel information

    Private Enum VideoEditButtons
        OrangeBarLeftButton = 0
        OrangeBarRightButton = 1
        GreenBarButton = 2
    End Enum


#Region "Auto segment"

#End Region

#Region "FootPedal functions"


    Private Function IsFootPedalPressed() As Boolean
        If Not fpc.IsFootPedalDetected(False) Then Return False
        Dim pedal As Footpedal = Footpedals.Pedals(0)
        If Not IsNothing(pedal) AndAlso (pedal.StartStopPressed OrElse _
        pedal.RewindPressed OrElse _
        pedal.FastForwardPressed) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function ReadFootpedalQuickJumpPeriod() As Long
        Return CLng(My.Settings.QuickJumpPeriod * 10 ^ 7)
    End Function


    Private Function ReadFootpedalRewindAndPausePeriod() As Long
        Return CLng(My.Settings.RewindPausePeriod * 10 ^ 7)
    End Function

    Private Function ReadFootpedalPlayPeriod() As Long
        Return CLng(My.Settings.PlayPeriod * 10 ^ 7)
    End Function

#End Region


#Region "Play and seek"

    Private Sub LogFootPedalStatus(ByVal value As FootPedalStatus)
        Log("footpdeal: " & [Enum].GetName(GetType(FootPedalStatus), value))
    End Sub


    Private Sub StartPlayWhileNavigate()
        If onPlayAndSeek Then Exit Sub
        onPlayAndSeek = True
        ThreadFactory.QueueUserWorkItem(Sub() OnPlayWhileNavigate())
    End Sub

#End Region

#Region "Foot Pedal Function"


    Private Function IsFootPedalAtInvalidStatus(ByVal pedal As Footpedal) As Boolean
        Try
            If Not pedal.RewindPressed AndAlso _
               Not pedal.FastForwardPressed AndAlso _
               Not pedal.StartStopPressed Then
                Log("bad foot pedal status!")
                ResetFootPedalStatus()
                Return True
            End If

            Return False
        Catch ex As Exception
            LogException(ex)
            Return True
        End Try
    End Function

    Private Sub ResetFootPedalStatus()
        Try
            'make sure the timers have been stopped
            StopOrangebarTimer()
            StopGreenbarTimer()
            StopFadeinTimer()
            player.Pause()
            mFootPedalStatus = FootPedalStatus.None
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Function InitFootPedal() As Boolean
        Dim rv As Boolean = False
        If fpc.InitFootPedal() Then
            fpc.OnFootpedalPressed(New ElvaRia.Components.FootpedalLibrary.ButtonPressHandler(AddressOf OnFootPedalPressed), True)
            fpc.OnFootpedalReleased(New ElvaRia.Components.FootpedalLibrary.ButtonReleaseHandler(AddressOf OnFootPedalRelease), True)
            rv = True
        End If
        Return rv
    End Function

    Private Sub RemoveFootpedalHandlers()
        If Not fpc.IsFootPedalDetected(False) Then Exit Sub
        fpc.OnFootpedalPressed(New ElvaRia.Components.FootpedalLibrary.ButtonPressHandler(AddressOf OnFootPedalPressed), False)
        fpc.OnFootpedalReleased(New ElvaRia.Components.FootpedalLibrary.ButtonReleaseHandler(AddressOf OnFootPedalRelease), False)
    End Sub

    Public Sub DisposeCVPlayer()
        If player IsNot Nothing Then
            player.Dispose()
            player = Nothing
        End If
    End Sub


#End Region


#Region "EPG Show Information"

    Private Function GetEPGDefaultRatingIndex() As Integer
        Return (_cv247Host.CVCulture.GetRatingsByCountry(_cv247Host.CVCulture.CountryCode).Length - 1)
    End Function

    Private Function GetRatingFromEpg(ByVal epgRatingValue As String) As String
        Dim ratingvalue As String = "Unrated"
        Try
            Select Case _cv247Host.CVCulture.CountryCode
                Case 44
                    If CV247Constants.GBR_VIDEORATINGS.Contains(epgRatingValue, StringComparer.CurrentCultureIgnoreCase) Then
                        ratingvalue = epgRatingValue.ToUpper
                    End If
                Case 61
                    If CV247Constants.AUS_VIDEORATINGS.Contains(epgRatingValue, StringComparer.CurrentCultureIgnoreCase) Then
                        ratingvalue = epgRatingValue.ToUpper
                    End If
                Case 64

                    If epgRatingValue.ToUpper.Equals("PGR") Then
                        epgRatingValue = "PG"
                    ElseIf epgRatingValue.ToUpper.Equals("AO") Then
                        epgRatingValue = "M"
                    End If
                    If CV247Constants.NZL_VIDEORATINGS.Contains(epgRatingValue, StringComparer.CurrentCultureIgnoreCase) Then
                        ratingvalue = epgRatingValue.ToUpper
                    End If

            End Select

        Catch ex As Exception
            Log(String.Format("Fail to get rating from EPG data due to Exception: {0}", ex.ToString))
        End Try

        Return ratingvalue
    End Function

#End Region


    Private Sub ShowFinder_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        DeactiveTime = Now
    End Sub

    Private Sub ShowFinder_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        'reset the player position
        greenbarLastPlayerPosition = -1
        DeactiveTime = Now
    End Sub


    Private Sub ComboBoxPlaybackRate_TextUpdate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAudoPlaybackRate.TextUpdate
        Try
            Dim newRateStr As String = DirectCast(sender, CV247ComboBox).Text.Trim()
            ChangePlaybackRate(newRateStr)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub ChangePlaybackRate(ByVal newRateStr As String)
        Try
            If Not IsNothing(newRateStr) Then
                Dim newRate As Double = 1
                If newRateStr.Equals("Minimum") Then
                    newRate = CaptureAndConvert.Constants.PLAYBACK_RATE_WTV_MIN
                ElseIf newRateStr.Equals("Maximum") Then
                    newRate = CaptureAndConvert.Constants.PLAYBACK_RATE_WTV_MAX
                Else
                    newRate = Convert.ToDouble(newRateStr) / 100
                End If
                ChangePlaybackRate(newRate)
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    Private Sub ChangePlaybackRate(ByVal newRate As Double)
        Try
            Log("ChangePlaybackRate: " & newRate.ToString)
            If Not IsNothing(player) Then
                player.PlaybackRate = newRate
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub ComboBoxPlaybackRate_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAudoPlaybackRate.SelectionChangeCommitted
        Try
            Dim newrateCombobox As CV247ComboBox = DirectCast(sender, CV247ComboBox)
            Dim newrate As String = "100"
            If newrateCombobox.SelectedIndex > -1 Then
                newrate = CStr(newrateCombobox.SelectedItem).Trim()
            End If
            ChangePlaybackRate(newrate)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub WaitForPlayWhileNavigateToComplete(Optional exitApp As Boolean = False)

        If Not onPlayAndSeek Then Exit Sub

        onPlayAndSeek = False
        Dim c As Integer = 0
        'wait until the worker has exited
        While Interlocked.CompareExchange(syncPointPlayWhileNavigate, -1, 0) <> 0
            Thread.Sleep(1)
            c += 1
            If exitApp AndAlso c = 2000 Then
                syncPointPlayWhileNavigate = 0
            End If
        End While
        Log([String].Format("waited {0} times for PlayWhileNavigate to exit.", c))
        syncPointPlayWhileNavigate = 0
    End Sub

    Private Function GetRecordingStartTime() As DateTime
        Return New Date(mEqTag.StartTimeStamp)
    End Function

    Private Sub EnableAutoSegment(ByVal value As Boolean)
        miAutoSegment.Visible = value
        btnAutoSegment.Visible = value
        autoInsertSecondsLabel.Visible = value
        autoInsertMinutesTextBox.Visible = value
        autoInsertMinutesLabel.Visible = value
        autoInsertSecondsTextBox.Visible = value
    End Sub

    Private Function IsLastRunningInstance() As Boolean

        'used to record the smallest value 
        Dim smallestElapsed As Long = 0
        'used to record the id of the instance with the smallest value
        Dim smallestTunerId As Byte = 0
        'to specify the type of the window
        'If true, the window is ShowFinder, otherwise, it is SmoothStreamingPlayer
        Dim isShowFinder = False


        For Each f As Form In Application.OpenForms
            Dim elapsed As Long = 0
            If TypeOf f Is SmoothStreamingPlayer Then
                Dim ssp As SmoothStreamingPlayer = CType(f, SmoothStreamingPlayer)
                elapsed = Now.Ticks - ssp.DeactiveTime.Ticks

                'if it is the the first time to execute the loop, assign values
                If smallestElapsed = 0 Then
                    smallestElapsed = elapsed
                    smallestTunerId = ssp.TunerFriendlyID
                    isShowFinder = False
                Else
                    'if not, compare the value derived from the instance with the current minimum and reset the value if the former is smaller.
                    If elapsed < smallestElapsed Then
                        smallestElapsed = elapsed
                        smallestTunerId = ssp.TunerFriendlyID
                        isShowFinder = False
                    End If
                End If
            ElseIf TypeOf f Is ShowFinder Then
                Dim thisform As ShowFinder = CType(f, ShowFinder)
                elapsed = Now.Ticks - thisform.DeactiveTime.Ticks

                'if it is the the first time to execute the loop, assign values
                If smallestElapsed = 0 Then
                    smallestElapsed = elapsed
                    smallestTunerId = thisform.TunerFriendlyID
                    isShowFinder = True
                Else
                    'if not, compare the value derived from the instance with the current minimum and reset the value if the former is smaller.
                    If elapsed < smallestElapsed Then
                        smallestElapsed = elapsed
                        smallestTunerId = thisform.TunerFriendlyID
                        isShowFinder = True
                    End If
                End If
            End If
        Next

        If smallestTunerId = TunerFriendlyID Then
            Return isShowFinder
        End If
        Return False
    End Function


    Private Class HasSubtitlesListener
        Implements IMediaEditListener

        Private _control As Label
        Private _appSrc As ApplicationSource
        Private _controller As MediaEditController
        Private _fullPathToRecordingXmlFile As String
        ''' <summary>
        ''' Nullable boolean object used to indicate whether WTV file contain subtitle. 
        ''' </summary>
        ''' <remarks>Currently it is used as semaphore to avoid calling GetWTVDVBSubtitleFormat() multiple time</remarks>
        Private wtvHasSubtitle As Boolean?


        Public Sub New(ByVal control As Label, ByVal appSrc As ApplicationSource, ByVal fullPathToRecordingXmlFile As String)
            _control = control
            _appSrc = appSrc
            _fullPathToRecordingXmlFile = fullPathToRecordingXmlFile
        End Sub

        Public Property Controller() As MediaEditController Implements IMediaEditListener.Controller
            Get
                Return _controller
            End Get
            Set(ByVal Value As MediaEditController)
                _controller = Value
            End Set
        End Property

        Private Sub Recalculate()
            Dim subtitlesAvailable As Boolean = False

            'Not neccessary for us to verify subtitle if media file don't have .wtv filename extension
            Dim fi As New IO.FileInfo(IO.Path.ChangeExtension(Controller.Media.FileName, ".srt"))
            If Controller.Media.FileName.ToLower.EndsWith(CaptureAndConvert.Constants.FILE_EXTENSION_WTV) AndAlso Not fi.Exists Then

                If IsNothing(wtvHasSubtitle) Then
                    If Not IsWTVRecordingCompleted() OrElse Not fi.Exists Then
                        Dim dvbSubFormat As SubtitleEncodingType = CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetWTVDVBSubtitleFormat(_appSrc, Controller.Media.FileName)
                        If dvbSubFormat <> SubtitleEncodingType.NONE Then
                            wtvHasSubtitle = True
                        Else
                            wtvHasSubtitle = False
                        End If
                    Else
                        wtvHasSubtitle = Controller.Subtitles.HasSubtitle(Controller.Media.StartTime, Controller.Media.EndTime)
                    End If
                End If

                subtitlesAvailable = wtvHasSubtitle.Value
            Else
                subtitlesAvailable = Controller.Subtitles.HasSubtitle(Controller.Media.StartTime, Controller.Media.EndTime)
            End If

            _control.Text = IIf(subtitlesAvailable, "Subtitles: Available", "Subtitles: None")
        End Sub

        Public Sub HandleChapterAdded(ByVal e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterAdded
        End Sub

        Public Sub HandleChapterChanged(ByVal e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterChanged
        End Sub

        Public Sub HandleChapterRemoved(ByVal e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterRemoved
        End Sub

        Public Sub HandleMediaInfoChanged(ByVal e As MediaInfoEventArgs) Implements IMediaEditListener.HandleMediaInfoChanged
            If e.PropertyName = "StartTime" OrElse e.PropertyName = "EndTime" Then
                Recalculate()
            End If
        End Sub

        Public Sub HandleSelectionChanged(ByVal e As EventArgs) Implements IMediaEditListener.HandleSelectionChanged
        End Sub

        Public Sub Refresh() Implements IMediaEditListener.Refresh
        End Sub

        Public Sub ResumeLayout() Implements IMediaEditListener.ResumeLayout
        End Sub

        Public Sub SuspendLayout() Implements IMediaEditListener.SuspendLayout
        End Sub

        Public Sub HandleMediaInfoLoaded(ByVal e As MediaInfoEventArgs) Implements IMediaEditListener.HandleMediaInfoLoaded
            Recalculate()
        End Sub

        Protected Function IsWTVRecordingCompleted() As Boolean
            Dim elements = From prog As XElement In XElement.Load(New IO.FileInfo(_fullPathToRecordingXmlFile).FullName).Elements("Program") _
                           Where String.Equals(prog.Attribute("FileName").Value, IO.Path.GetFileName(Controller.Media.FileName), StringComparison.OrdinalIgnoreCase) _
                           Select prog.Attribute("StopTime").Value

            If Not IsNothing(elements.FirstOrDefault) Then
                Return CType(IIf(elements.FirstOrDefault = "0", False, True), Boolean)
            End If

            Return False
        End Function

    End Class

    Private Class SplicePointLabelCompareClass
        Implements IComparer(Of Label)

        Public Sub New()

        End Sub

        Public Function Compare(ByVal x As System.Windows.Forms.Label, _
       ByVal y As System.Windows.Forms.Label) As Integer Implements IComparer(Of Label).Compare

            'Get the offsets of both the elements.
            Dim xOffset As Integer = x.Left
            Dim yOffset As Integer = y.Left

            ' If equal, returns 0.  
            ' If x < y, returns less than 0.  
            ' If x > y, returns more than 0.  
            If (xOffset > yOffset) Then
                Compare = 1
            ElseIf (xOffset = yOffset) Then
                Compare = 0
            Else
                Compare = -1
            End If
        End Function


    End Class

    Private Class MergeChaptersListener
        Implements IMediaEditListener

        Private _button As Control
        Private _controller As MediaEditController

        Public Sub New(ByVal button As Control)
            _button = button
        End Sub

        Public Property Controller() As MediaEditController Implements IMediaEditListener.Controller
            Get
                Return _controller
            End Get
            Set(ByVal Value As MediaEditController)
                _controller = Value
            End Set
        End Property

        Public Sub HandleChapterAdded(ByVal e As MediaChapterEventArgs) _
           Implements IMediaEditListener.HandleChapterAdded

        End Sub

        Public Sub HandleChapterChanged(ByVal e As MediaChapterEventArgs) _
           Implements IMediaEditListener.HandleChapterChanged

        End Sub

        Public Sub HandleChapterRemoved(ByVal e As MediaChapterEventArgs) _
           Implements IMediaEditListener.HandleChapterRemoved

        End Sub

        Public Sub HandleMediaInfoChanged(ByVal e As MediaInfoEventArgs) _
           Implements IMediaEditListener.HandleMediaInfoChanged

        End Sub

        Public Sub HandleSelectionChanged(ByVal e As EventArgs) Implements IMediaEditListener.HandleSelectionChanged
            _button.Enabled = Controller.CanMergeSelectedChapters
        End Sub

        Public Sub Refresh() Implements IMediaEditListener.Refresh
            _button.Enabled = Controller.CanMergeSelectedChapters
        End Sub

        Public Sub ResumeLayout() Implements IMediaEditListener.ResumeLayout
            _button.ResumeLayout()
        End Sub

        Public Sub SuspendLayout() Implements IMediaEditListener.SuspendLayout
            _button.SuspendLayout()
        End Sub

        Public Sub HandleMediaInfoLoaded(ByVal e As MediaInfoEventArgs) _
           Implements IMediaEditListener.HandleMediaInfoLoaded
        End Sub

    End Class

    Private Class DurationListener
        Implements IMediaEditListener

        Private _form As ShowFinder
        Private _controller As MediaEditController

        Private _switching As Boolean = False

        Public Sub New(ByVal form As ShowFinder)
            _form = form
        End Sub

        Public Property Controller() As MediaEditController Implements IMediaEditListener.Controller
            Get
                Return _controller
            End Get
            Set(ByVal Value As MediaEditController)
                _controller = Value
            End Set
        End Property

        Public Sub HandleChapterChanged(ByVal e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterChanged
            Select Case e.PropertyName
                Case "Enabled"
                    SwitchSliderBar(e.Chapter)
            End Select
        End Sub

        Private Sub SwitchSliderBar(ByVal chapter As MediaChapter)
            If _switching Then Exit Sub
            _switching = True
            Try

                Dim desiredState As Boolean
                Dim index As Object
                index = Controller.Media.Chapters.IndexOf(chapter)
                If Equals(Controller.Media.StartTime, TimeSpan.Zero) Then
                    desiredState = _form.arrDesiredChapters(index)
                ElseIf index + 1 < _form.arrDesiredChapters.Count Then
                    desiredState = _form.arrDesiredChapters(index + 1)
                End If


                If Not Equals(chapter.Enabled, desiredState) Then
                    If chapter.Enabled Then
                        Dim pb1Cord As Integer
                        If index = 0 Then
                            pb1Cord = 24
                        Else
                            Dim splicePointLabel As Label
                            splicePointLabel = _form.splicePointLabels(index - 1)
                            pb1Cord = splicePointLabel.Left + 1
                        End If
                        _form.InsertSelectedChapter(pb1Cord)
                    Else
                        Dim number As Object = -1
                        For i As Integer = 0 To index - 1
                            If Controller.Media.Chapters(i).Enabled Then
                                number += 1
                            End If
                        Next
                        number += 1
                        Dim disabledSelectedChapter As PictureBox
                        disabledSelectedChapter = _form.selectedChapters(number)
                        _form.RemoveSelectedChapter(disabledSelectedChapter, number)
                    End If
                End If

            Catch ex As Exception
                _form.LogException(ex)
            End Try

            _switching = False

        End Sub

        Public Sub HandleChapterAdded(ByVal e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterAdded
        End Sub

        Public Sub HandleChapterRemoved(ByVal e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterRemoved
        End Sub

        Public Sub HandleMediaInfoChanged(ByVal e As MediaInfoEventArgs) Implements IMediaEditListener.HandleMediaInfoChanged
        End Sub

        Public Sub HandleSelectionChanged(ByVal e As EventArgs) Implements IMediaEditListener.HandleSelectionChanged
        End Sub

        Public Sub Refresh() Implements IMediaEditListener.Refresh
        End Sub

        Public Sub ResumeLayout() Implements IMediaEditListener.ResumeLayout
        End Sub

        Public Sub SuspendLayout() Implements IMediaEditListener.SuspendLayout
        End Sub

        Public Sub HandleMediaInfoLoaded(ByVal e As MediaInfoEventArgs) Implements IMediaEditListener.HandleMediaInfoLoaded
        End Sub

    End Class

    Private Enum CurrentAction
        None = 0
        PlayVideo = 1
        NavigateOrangeBar = 2
        NavigateGreenBar = 3
    End Enum

    Private Enum ButtonClickStatus
        NoneButtonClicked = 0
        LeftButtonClicked = 1
        RightButtonClicked = 2
    End Enum

    Public Structure FLASHWINFO
        Public cbSize As UInt32
        Public hwnd As IntPtr
        Public dwFlags As UInt32
        Public uCount As UInt32
        Public dwTimeout As UInt32
    End Structure

    Private Sub ResetNavigationIconsPosition()
        navigatePicLocationY = 246
    End Sub

    Private Sub SliderBarButtonLostFocus(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

#Region "Standalone function"

    Private Function IsAudioOnlyChannelOnStandaloneManager() As Boolean
        Return (Envt.Standalone AndAlso mEqTag.IsAudioOnly)
    End Function

#End Region


End Class
