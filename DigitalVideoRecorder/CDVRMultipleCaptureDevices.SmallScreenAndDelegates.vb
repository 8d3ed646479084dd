' Adjusts the form's layout for small screens, picks whether a source file is transcoded as audio
' or video, and declares the delegate and enum types that the rest of the class uses. The layout
' pass runs only when CalbeVex.Instance reports IsSmallScreenDVR. It first shrinks the font and
' then places labels against the form's width and the start button. The transcode check decides by
' file extension first. For MP4 and WTV files it probes the container through DirectShowUtils.
Imports DirectShowLib
Imports CaptureAndConvert.Structures
Imports CaptureAndConvert.DeviceControl
Imports CaptureAndConvert.Utilities
Imports System.Xml.Serialization
Imports System.IO
Imports CalbeVex
Imports CalbeVex.TunerOptimiseItem
Imports ElvaRia.DVDRIP.Base.UI
Imports System.Web
Imports System.Media

Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The font is set before any AutoSize label is positioned, so each label's Width already
    ''' reflects the smaller font when the X offsets below are computed.
    ''' </summary>
    Private Sub CheckAndInitializeDVRInSmallScreen()
        Log("Screen.PrimaryScreen.Bounds: " + Screen.PrimaryScreen.Bounds.ToString)
        If CalbeVex.Instance.IsSmallScreenDVR = True Then
            Me.AutoSize = True
            Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Code is not properly organised or looks 
            '
            'Problem - It is not possible to set the font easily, as we have to recursively perform the operation on all the controls which are on the 
            'panel. Hence it will be difficult to manage the various locations. This is by far the easiest solution to quickly get the DVR working on
            'a small screen. Drawback with this solution is that another skin needs to be maintained for the small screen or some dimensions can be dropped.
            Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

            ' Each column is sized from its list view's current width minus a fixed margin. For
            ' example, a 300-pixel step2ListView gives a 266-pixel column.
            Me.editQueueItemColumnHeader.Width = Me.step2ListView.Width - 34
            Me.optimiseQueueColumnHeader.Width = Me.step3ListView.Width - 70

            Me.VideoSettingsLinkLabel.AutoSize = True
            ' Puts the label's right edge 10 pixels inside the form's right edge and nudges it 2
            ' pixels down. For example, an 800-wide form and a 120-wide label give X = 670.
            Me.VideoSettingsLinkLabel.Location = New Point(Me.Width - 10 - Me.VideoSettingsLinkLabel.Width, VideoSettingsLinkLabel.Location.Y + 2)
            Me.Label4.AutoSize = True
            Me.Label4.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)

            Me.optimisationStatusLabel.AutoSize = True

            ' This is the horizontal space between the start button's right edge and the form's
            ' right edge.
            Dim encodingTimeRemainingValueLabelWidth As Integer = Me.Width - Me.startOptimiseButton.Location.X - Me.startOptimiseButton.Width
            Me.encodingTimeRemainingValueLabel.AutoSize = True
            ' Subtracting that space from Me.Width leaves X = button X + button width − label
            ' width, so the value label's right edge lines up with the start button's right edge.
            Me.encodingTimeRemainingValueLabel.Location = New Point(Me.Width - (encodingTimeRemainingValueLabelWidth) - Me.encodingTimeRemainingValueLabel.Width, Me.encodingTimeRemainingValueLabel.Location.Y)
            Me.encodingTimeRemainingLabel.AutoSize = True
            ' This depends on the value label having been placed just above. The caption ends 2
            ' pixels to the left of the value label.
            Me.encodingTimeRemainingLabel.Location = New Point(Me.encodingTimeRemainingValueLabel.Location.X - 2 - Me.encodingTimeRemainingLabel.Width, Me.encodingTimeRemainingLabel.Location.Y)
            'End of code not properly organised

            Me.device1ActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize

            ' Each active and inactive device indicator resizes to fit its image instead of
            ' stretching to the designer size.
            Me.device1InActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device2ActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device2InActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device3ActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device3InActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device4ActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device4InActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device5ActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device5InActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device6ActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me.device6InActivePictureBox.SizeMode = PictureBoxSizeMode.AutoSize
        End If
    End Sub

    ''' <summary>
    ''' Returns the enum's zero value when the path is null or empty, or when any step throws.
    ''' Extension matches ignore case, and any extension not listed is treated as video.
    ''' </summary>
    Private Function GetTranscodedObjectType(sourceWTVFilePath As String) As TranscodeMode
        Dim toReturn As TranscodeMode = Nothing
        Try
            If String.IsNullOrEmpty(sourceWTVFilePath) Then
                Return toReturn
            End If

            If String.Compare(Path.GetExtension(sourceWTVFilePath), CaptureAndConvert.Constants.FILE_EXTENSION_MP3, True) = 0 OrElse String.Compare(Path.GetExtension(sourceWTVFilePath), CaptureAndConvert.Constants.FILE_EXTENSION_M4A, True) = 0 Then
                Return TranscodeMode.TranscodeAudio
            ElseIf String.Compare(Path.GetExtension(sourceWTVFilePath), CaptureAndConvert.Constants.FILE_EXTENSION_MP4, True) = 0 OrElse String.Compare(Path.GetExtension(sourceWTVFilePath), CaptureAndConvert.Constants.FILE_EXTENSION_WTV, True) = 0 Then
                Dim audioEncodingType As CaptureAndConvert.AudioEncodingType = CaptureAndConvert.AudioEncodingType.NO_AUDIO
                ' MP4 and WTV files can hold only audio, so the container is probed, and a file
                ' with no video stream is sent to audio transcoding.
                If DirectShowUtils.Instance.ContainerHasAudioDataOnly(CaptureAndConvert.ApplicationSource.DEFAULT, sourceWTVFilePath, audioEncodingType) = True Then
                    Return TranscodeMode.TranscodeAudio
                Else
                    Return TranscodeMode.TranscodeVideo
                End If
            Else
                Return TranscodeMode.TranscodeVideo
            End If
        Catch ex As Exception
            ' The exception is logged and swallowed, so control falls through to return the zero
            ' value.
            LogException(ex)
        End Try
        Return toReturn
    End Function

    Private Sub step3ListView_ItemActivate(sender As System.Object, e As System.EventArgs) Handles step3ListView.ItemActivate
    End Sub

    Public Delegate Sub CompressionCompleteEventHandler()

    Public Enum HDSpaceStatus
        LOW_HD
        WARNING_HD
        HIGH_HD
    End Enum

    ''' <summary>
    ''' The free-space figure is passed as an unsigned 64-bit value, so sizes above the 32-bit range
    ''' are not truncated.
    ''' </summary>
    Public Delegate Sub LowHDSpaceHander(lowHDSpace As UInt64)
    Public Delegate Sub TranscodeVideoErrorHandler(videoTranscodeErr As String)

End Class
