''' <summary>
''' Converts between TimeSpan values and text in three ways: a fixed clock string, a worded
''' duration, and parsing the clock string back into a TimeSpan. On any exception each method logs
''' through CvLog and returns an empty string or TimeSpan.Zero instead of throwing.
''' </summary>
Friend Class CvConverter

#Region " Class Methods "

    ''' <summary>
    ''' Uses only the Hours, Minutes, Seconds and Milliseconds components, so whole days are
    ''' dropped: 1 day 2 h 3 min 4.005 s becomes "02:03:04.005".
    ''' </summary>
    Friend Shared Function ConvertToTimeString(ByVal lpTime As TimeSpan) As String
        Dim strTime As String = String.Empty

        Try
            strTime = strTime & lpTime.Hours.ToString("00") & ":" & lpTime.Minutes.ToString("00") & ":" & lpTime.Seconds.ToString("00") & "." & lpTime.Milliseconds.ToString("000")
            Return strTime
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while converting time span to string.", "{CE8552A4-1D17-43ec-BA47-67B85F2D8E3F}")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Builds the text from the smallest unit up, prepending each larger unit. A unit is skipped
    ''' while its Total value is below one, and counts of 0 and 1 take the singular word. Example: 1
    ''' h 0 min 5 s gives "5 Seconds", then "0 Minute 5 Seconds", then "1 Hour 0 Minute 5 Seconds"
    ''' after trimming; 90 s gives "1 Minute 30 Seconds".
    ''' </summary>
    Friend Shared Function ConvertToTimeStringWithText(ByVal lpTime As TimeSpan) As String
        Dim strTime As String = String.Empty

        Try
            ' A negative span adds nothing in any block, so it comes back as an empty string.
            If lpTime.TotalSeconds < 0 Then
            ElseIf Math.Floor(lpTime.TotalSeconds) = 0 Then
                ' Milliseconds appear only for spans under one second, and a zero span yields "0
                ' Minute". Longer spans drop their milliseconds.
                If lpTime.Milliseconds = 0 Then
                    strTime = "0 Minute"
                ElseIf lpTime.Milliseconds = 1 Then
                    strTime = CStr(lpTime.Milliseconds) & " Millisecond"
                Else
                    strTime = CStr(lpTime.Milliseconds) & " Milliseconds"
                End If
            ElseIf lpTime.Seconds = 0 Or lpTime.Seconds = 1 Then
                strTime = CStr(lpTime.Seconds) & " Second " & strTime
            Else
                strTime = CStr(lpTime.Seconds) & " Seconds " & strTime
            End If

            If lpTime.TotalMinutes < 0 Then
            ElseIf Math.Floor(lpTime.TotalMinutes) = 0 Then
            ElseIf lpTime.Minutes = 0 Or lpTime.Minutes = 1 Then
                strTime = CStr(lpTime.Minutes) & " Minute " & strTime
            Else
                strTime = CStr(lpTime.Minutes) & " Minutes " & strTime
            End If

            If lpTime.TotalHours < 0 Then
            ElseIf Math.Floor(lpTime.TotalHours) = 0 Then
            ElseIf lpTime.Hours = 0 Or lpTime.Hours = 1 Then
                strTime = CStr(lpTime.Hours) & " Hour " & strTime
            Else
                strTime = CStr(lpTime.Hours) & " Hours " & strTime
            End If

            If lpTime.TotalDays < 0 Then
            ElseIf Math.Floor(lpTime.TotalDays) = 0 Then
            ElseIf lpTime.Days = 0 Or lpTime.Days = 1 Then
                strTime = CStr(lpTime.Days) & " Day " & strTime
            Else
                strTime = CStr(lpTime.Days) & " Days " & strTime
            End If

            strTime = strTime.Trim()
            Return strTime
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while converting time span to string with text.", "{FF4A4E0D-5099-4593-A397-8ED38AF392A3}")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Expects "h:m:s" with an optional fraction on the seconds; "01:02:03.456" gives 1 h 2 min 3 s
    ''' 456 ms. Blank or Nothing input returns Zero without logging.
    ''' </summary>
    Friend Shared Function ConvertToTimeSpan(ByVal lpStrTime As String) As TimeSpan
        Dim nbrHours As Integer = 0
        Dim nbrMinutes As Integer = 0
        Dim nbrSeconds As Integer = 0
        Dim nbrMilliseconds As Integer = 0
        Dim strTimeParts() As String = Nothing
        Dim tsTime As TimeSpan = TimeSpan.Zero

        Try
            If lpStrTime Is Nothing Then
                Return TimeSpan.Zero
            End If

            lpStrTime = lpStrTime.Trim()
            If lpStrTime.Length = 0 Then
                Return TimeSpan.Zero
            End If

            ' Fewer than three parts throws on indexing and ends in the logged Zero result. Parts
            ' after the third are ignored.
            strTimeParts = lpStrTime.Split(":"c)
            nbrHours = CInt(strTimeParts(0))
            nbrMinutes = CInt(strTimeParts(1))
            ' Seconds are parsed with the invariant culture, so the decimal mark must be a dot.
            ' Hours and minutes go through CInt, which uses the current culture.
            nbrSeconds = CInt(Math.Floor(Double.Parse(strTimeParts(2), System.Globalization.CultureInfo.InvariantCulture)))
            ' Milliseconds are the seconds fraction times 1000. CInt rounds to the nearest
            ' integer, so a floating product a hair under 456 still gives 456.
            nbrMilliseconds = CInt(Double.Parse(strTimeParts(2), System.Globalization.CultureInfo.InvariantCulture) * 1000 - nbrSeconds * 1000)

            tsTime = New TimeSpan(0, nbrHours, nbrMinutes, nbrSeconds, nbrMilliseconds)
            Return tsTime
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while converting string to time span.", "{642055EA-0A10-453b-8C16-974D237C0AF6}")
            Return TimeSpan.Zero
        End Try
    End Function

#End Region

End Class
