' Checks a file extension against three fixed lists that the shared constructor builds once, and
' gives a list of supported format names for display. Each check returns False for Nothing and
' lowercases its input before lookup, so callers pass the extension with its leading dot, as in
' ".MOV". The general list also holds every QT extension, so any extension that passes IsQTVideo
' also passes IsValidCVVideo.
Imports System.Collections.Generic
Imports System.Linq

Public Class PlaybackInfo
    Private Shared Property SupportedFileFormat As List(Of String)
    Private Shared Property SupportedQTFiles As IList(Of String)
    Private Shared Property SupportedALROTIARecordingFiles As IList(Of String)

    Shared Sub New()
        SupportedQTFiles = New List(Of String)

        SupportedQTFiles.Add(".mp4")
        SupportedQTFiles.Add(".mov")
        SupportedQTFiles.Add(".m4p")
        SupportedQTFiles.Add(".m4v")
        SupportedQTFiles.Add(".m4a")
        SupportedQTFiles.Add(".mp3")

        SupportedFileFormat = New List(Of String)
        SupportedFileFormat.Add(".avi")
        SupportedFileFormat.Add(".mpg")
        SupportedFileFormat.Add(".divx")
        SupportedFileFormat.Add(".mpeg")

        'Support MPEG-1 video (http://en.wikipedia.org/wiki/MPEG-1).
        SupportedFileFormat.Add(".mpe")
        SupportedFileFormat.Add(".m1v")
        SupportedFileFormat.Add(".m2v")
        SupportedFileFormat.Add(".clk")
        SupportedFileFormat.Add(".dvr-ms")
        SupportedFileFormat.Add(".wtv")
        SupportedFileFormat.Add(".wmv")
        SupportedFileFormat.Add(".asf")
        SupportedFileFormat.Add(".vob")
        ' Appended last so the general list also accepts every QT extension; the QT list must be
        ' filled before this line runs.
        SupportedFileFormat.AddRange(SupportedQTFiles)

        ' Each entry here also appears in the general list above.
        SupportedALROTIARecordingFiles = New List(Of String)
        SupportedALROTIARecordingFiles.Add(".mpg")
        SupportedALROTIARecordingFiles.Add(".dvr-ms")
        SupportedALROTIARecordingFiles.Add(".wtv")
    End Sub

    Public Shared Function IsValidCVVideo(ByVal videoExtension As String) As Boolean
        If IsNothing(videoExtension) Then
            Return False
        End If
        ' Matching is exact after lowercasing, so "MOV" without the dot, or ".mov " with a
        ' trailing space, returns False.
        Return SupportedFileFormat.Contains(videoExtension.ToLower())
    End Function

    Public Shared Function IsQTVideo(ByVal videoExtension As String) As Boolean
        If IsNothing(videoExtension) Then
            Return False
        End If
        Return SupportedQTFiles.Contains(videoExtension.ToLower())
    End Function

    Public Shared Function IsValidALROTIARecordingVideo(ByVal videoExtension As String) As Boolean
        If IsNothing(videoExtension) Then
            Return False
        End If
        Return SupportedALROTIARecordingFiles.Contains(videoExtension.ToLower())
    End Function

    ''' <summary>
    ''' Builds a new list on each call, so callers may change it; these are display names, not the
    ''' extensions checked above.
    ''' </summary>
    Public Shared Function GetCVSupportedFileList() As IList(Of String)
        Dim fileList As New List(Of String)
        fileList.Add("MPEG-1")
        fileList.Add("MPEG-2")
        fileList.Add("MPEG-4 (DivX, XViD)")
        fileList.Add("MPEG-4 (H.264/AAC)")
        fileList.Add("DVR-MS")
        fileList.Add("ASF/WMV")
        fileList.Add("ElvaRia Video Package (.clk)")
        Return fileList
    End Function

End Class
