' Turns stored video data into values and text for display: the total length of the chosen
' chapters or sections, a UTC timestamp string without its trailing "Z", action and status labels,
' and chapter names. Each method works alone, reading only its arguments and Envt.Standalone. All
' but GetChapterNames catch exceptions, log them and then return the default value for their type
' (0 or Nothing).
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Components.VideoEditor
Imports System.Data.SqlClient
Imports ElvaRia.Components.FtpUpload
Imports CaptureAndConvert
Imports XPTable.Models
Imports XPTable.Editors
Imports XPTable.Renderers
Imports XPTable
Imports XPTable.Sorting
Imports XPTable.Events
Imports ElvaRia.Base
Imports OBLETRA.DAO
Imports ElvaRia.Components.MediaEditor

Partial Public Class MainForm
    Inherits Form
    Implements IServiceProvider

    ''' <summary>
    ''' Splice points divide the video into chapters. With 0 added at the front and ttlDuration at
    ''' the end, chapter i runs from arr(i) to arr(i+1). For example, splice points {30, 90}, a
    ''' total of 120 and flags {True, False, True} give the list [0, 30, 90, 120] and a result of 30
    ''' + 30 = 60.
    ''' </summary>
    Private Function GetSelectedVideoDuration(ByVal arrSplicePoints() As Long, ByVal arrDesiredChapters() As Boolean, ByVal ttlDuration As Long) As Long
        Try
            Dim arr As New ArrayList(arrSplicePoints)
            Dim selectedDuration As Long = 0
            arr.Insert(0, 0)
            arr.Add(ttlDuration)
            ' If there are more flags than chapters, arr(i + 1) goes past the end and throws. The
            ' inner Try logs this, skips that chapter and continues the loop.
            For i As Integer = 0 To arrDesiredChapters.Length - 1
                If arrDesiredChapters(i) = True Then
                    Try
                        Dim startSecond As Long = CLng(arr(i))
                        Dim endSecond As Long = CLng(arr(i + 1))
                        selectedDuration += endSecond - startSecond
                    Catch ex As Exception
                        Log(ex.ToString)
                    End Try
                End If
            Next
            Return selectedDuration
        Catch ex As Exception
            Log("Encountered an exception in GetSelectedVideoDuration" + vbNewLine + ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Each entry is a start/end pair, and entries of any other length are skipped without a log. A
    ''' pair that cannot convert to Long is logged and skipped. For example, {{10, 40}, {100, 130}}
    ''' gives 60.
    ''' </summary>
    Private Function GetSelectedVideoDuration(ByVal selSections As ArrayList) As Long
        Try
            Dim selectedDuration As Long = 0
            For Each arr As ArrayList In selSections
                If arr.Count = 2 Then
                    Try
                        Dim start As Long = CLng(arr(0))
                        Dim [end] As Long = CLng(arr(1))
                        selectedDuration += [end] - start
                    Catch ex As Exception
                        Log(ex.ToString)
                    End Try
                End If
            Next
            Return selectedDuration
        Catch ex As Exception
            Log("Encountered an exception in GetSelectedVideoDuration" + vbNewLine + ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Takes DateTime ticks. The "u" format ends with a "Z", which Substring removes, leaving
    ''' "yyyy-MM-dd HH:mm:ss". Tick values out of range throw, are logged, and the function returns
    ''' Nothing.
    ''' </summary>
    Private Function GetUniversalDateTime(ByVal timeticks As Long) As String
        Try
            Dim dt As New DateTime(timeticks)
            Dim datetimeStr As String = dt.ToString("u")
            datetimeStr = datetimeStr.Substring(0, datetimeStr.Length - 1)
            Return datetimeStr
        Catch ex As Exception
            Log("Encountered an exception in GetUniversalDateTime" + vbNewLine + ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' In standalone mode both AddToLibrary and Reimport show "Export". An action with no Case
    ''' returns Nothing.
    ''' </summary>
    Private Function GetActionStr(ByVal _action As Actions) As String
        Try
            Select Case _action
                Case Actions.AddToLibrary
                    Return IIf(Envt.Standalone, "Export", "Import")
                Case Actions.Reimport
                    Return IIf(Envt.Standalone, "Export", "Re-Import")
                Case Actions.Cancel
                    Return "Cancel"
            End Select
        Catch ex As Exception
            Log("Encountered an exception in GetVideoStatusStr" + vbNewLine + ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Both subtitle error states show "Completed", the same as RippingSubtitleCompleted. A status
    ''' with no branch falls back to its enum member name.
    ''' </summary>
    Private Function GetVideoStatusStr(ByVal videoEditStatus As VideoEditingStatus) As String
        Try
            If videoEditStatus = VideoEditingStatus.NotImported Then
                Return "Not Imported"
            ElseIf videoEditStatus = VideoEditingStatus.Importing Then
                Return "Importing Video"
            ElseIf videoEditStatus = VideoEditingStatus.Completed Then
                Return "Video Imported"
            ElseIf videoEditStatus = VideoEditingStatus.AudioImported Then
                Return "Audio Imported"
            ElseIf videoEditStatus = VideoEditingStatus.AudioExported Then
                Return "Audio Exported"
            ElseIf videoEditStatus = VideoEditingStatus.RippingSubtitle Then
                Return "Adding Subtitle"
            ElseIf videoEditStatus = VideoEditingStatus.ImportingSubtitle Then
                Return "Importing Subtitle"
            ElseIf videoEditStatus = VideoEditingStatus.RippingSubtitleCompleted Then
                Return "Completed"
            ElseIf videoEditStatus = VideoEditingStatus.TranscodingError Then
                Return "Transcode Error"
            ElseIf videoEditStatus = VideoEditingStatus.ImportingError Then
                Return "Import Video Error"
            ElseIf videoEditStatus = VideoEditingStatus.RippingSubtitleError OrElse videoEditStatus = VideoEditingStatus.ImportingSubtitleError Then
                Return "Completed"
            Else
                Return System.Enum.GetName(GetType(VideoEditingStatus), videoEditStatus)
            End If
        Catch ex As Exception
            Log("Encountered an exception in GetVideoStatusStr" + vbNewLine + ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' DesiredChapterList and ChapterNames share positions. A selected index takes its stored name
    ''' if one exists at that position; otherwise it is called "Chapter n", where n counts only
    ''' selected chapters. For example, flags {True, False, True} with no names give "Chapter 0" and
    ''' "Chapter 1".
    ''' </summary>
    Private Function GetChapterNames(ByVal tcTag As TCQTag) As ArrayList
        Dim chapterNames As New ArrayList
        Dim chapIdx As Integer = 0
        For i As Integer = 0 To tcTag.DesiredChapterList.Count - 1
            ' Object.Equals counts only entries equal to Boolean True. Nothing, False or a
            ' non-Boolean value such as Integer 1 leaves the chapter out.
            If Object.Equals(tcTag.DesiredChapterList(i), True) Then
                If (Not tcTag.ChapterNames Is Nothing) AndAlso i < tcTag.ChapterNames.Length Then
                    chapterNames.Add(tcTag.ChapterNames(i))
                Else
                    chapterNames.Add("Chapter " & chapIdx)
                End If
                chapIdx += 1
            End If
        Next
        Return chapterNames
    End Function

End Class
