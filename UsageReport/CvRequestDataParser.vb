' Reads the request log file line by line and turns each pipe-separated line into a detail, binary
' or search request, which is appended to the shared lists in CvRequestData. ParseRequest drives
' the loop, and AnalyseLineContent picks an analyser from the numeric command in the first field.
' Each analyser reads the client, date and time fields through GetClientDetails, ParseDate and
' ParseTime. Lines that are empty, lack a numeric command, are too short or throw are dropped
' without stopping the run. Dates and times are parsed with the current culture first and then
' with hand-written digit scanners.
Imports ElvaRia.Data
Class CvRequestDataParser

    ''' <summary>
    ''' Each call reads the whole log from the start and adds to the CvRequestData lists without
    ''' clearing them here, so a second call adds the same requests again.
    ''' </summary>
    Public Shared Sub ParseRequest()
        ' FileShare.ReadWrite lets the log be opened while another process still has it open for
        ' writing.
        Using fileStream = New IO.FileStream(CvLibraryServerInfo.RequestLogFilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Using reader = New IO.StreamReader(fileStream)
                While True
                    Try
                        Dim content = reader.ReadLine
                        ' ReadLine returns Nothing only at the end of the stream, which ends the
                        ' loop normally.
                        If content Is Nothing Then
                            Exit While
                        End If
                        AnalyseLineContent(content)
                    Catch ex1 As Threading.ThreadAbortException
                        ' Thread aborts are passed on instead of being absorbed by the general
                        ' catch below.
                        Throw ex1
                    Catch ex As Exception
                        ' After any other error, the loop stops only if the underlying stream is
                        ' at its end; otherwise it goes on with the next line.
                        If fileStream.Position = fileStream.Length Then
                            Exit Sub
                        End If
                    End Try
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Splits the line on '|' and dispatches on the first field, so the numeric command decides
    ''' which field layout the rest of the line is read with; unknown commands are ignored.
    ''' </summary>
    Private Shared Sub AnalyseLineContent(ByVal lineContent As String)
        Dim command As Integer = 0
        Dim splits() As String = Nothing
        Dim power() As Char = New Char() {"|"}
        Try
            If String.IsNullOrEmpty(lineContent) Then
                Exit Sub
            End If
            splits = lineContent.Split(power)
            If splits Is Nothing OrElse splits.Length < 1 Then
                Exit Sub
            End If
            If Integer.TryParse(splits(0), command) = False Then
                Exit Sub
            End If
            Select Case command
                Case CvConstants.SVC_REQUEST_VIDEO_DETAILS_CMD, CvConstants.SVC_REQUEST_LESSON_DETAILS_CMD, CvConstants.SVC_REQUEST_AUDIO_DETAILS_CMD,
                     CvConstants.SVC_REQUEST_IMAGE_COLLECTION_CMD, CvConstants.SVC_REQUEST_LEARNING_OBJECT_CMD
                    ' Each analyser receives the full split array, including the command at index
                    ' 0, and parses that command again itself.
                    AnalyseDetailsRequestContent(splits)
                Case CvConstants.SVC_REQUEST_VIDEO_CHAPTER_BINARY_CMD, CvConstants.SVC_REQUEST_RESOURCE_BNIARY_CMD, CvConstants.SVC_REQUEST_AUDIO_CHAPTER_BINARY_CMD,
                     CvConstants.SVC_REQUEST_IMAGE_BINARY_CMD, CvConstants.SVC_REQUEST_LEARNING_OBJECT_BINARY_CMD
                    AnalyseBinaryRequestContent(splits)
                Case CvConstants.SVC_REQUEST_SEARCH_CMD, CvConstants.SVC_REQUEST_SEARCH_ADVANCED_CMD
                    AnalyseSearchRequestContent(splits)
                Case Else
                    ' Do nothing.
            End Select
        Catch ex1 As Threading.ThreadAbortException
            Throw ex1
        Catch ex As Exception
            ' ignore this line.
        End Try
    End Sub

    ''' <summary>
    ''' Field layout: command, record ID, client, date, time. Only the command and the record ID
    ''' must parse; a bad client, date or time still adds a request, with Nothing or
    ''' DateTime.MinValue in those fields.
    ''' </summary>
    Private Shared Sub AnalyseDetailsRequestContent(ByVal para() As String)
        If para.Length < 5 Then
            Exit Sub
        End If
        Dim command As Integer = 0
        Dim recordId As Integer = 0
        Dim clientDetail As CvClientDetails = Nothing
        Dim requestDate As DateTime
        Dim requestTime As DateTime
        Dim request As CvDetailRequest
        If Integer.TryParse(para(0), command) = False Then
            Exit Sub
        End If

        If Integer.TryParse(para(1), recordId) = False Then
            Exit Sub
        End If
        clientDetail = GetClientDetails(para(2))
        requestDate = ParseDate(para(3))
        requestTime = ParseTime(para(4))

        request = New CvDetailRequest With {.Command = command, .ClientDetails = clientDetail, .RequestDate = requestDate, .RequestTime = requestTime, .RecordID = recordId}
        CvRequestData.DetailRequest.Add(request)
    End Sub

    ''' <summary>
    ''' Field layout: command, binary file name, client, date, time. An empty file name drops the
    ''' line, but a name whose stem is not a number still adds a request with BinaryFile set to
    ''' Nothing.
    ''' </summary>
    Private Shared Sub AnalyseBinaryRequestContent(ByVal para() As String)
        If para.Length < 5 Then
            Exit Sub
        End If
        Dim command As Integer = 0
        Dim clientDetail As CvClientDetails = Nothing
        Dim requestDate As DateTime
        Dim requestTime As DateTime
        Dim binary As CvBinaryFileInfo = Nothing
        Dim request As CvBinaryRequest


        If Integer.TryParse(para(0), command) = False Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(para(1)) Then
            Exit Sub
        Else
            binary = GetBinaryFileInfo(para(1))
        End If
        clientDetail = GetClientDetails(para(2))
        requestDate = ParseDate(para(3))
        requestTime = ParseTime(para(4))

        request = New CvBinaryRequest With {.Command = command, .ClientDetails = clientDetail, .RequestDate = requestDate, .RequestTime = requestTime, .BinaryFile = binary}
        CvRequestData.BinaryRequest.Add(request)
    End Sub

    ''' <summary>
    ''' Field layout: command, a second field that is not read, keywords, client, date, time; the
    ''' keywords are stored as written, without trimming or splitting.
    ''' </summary>
    Private Shared Sub AnalyseSearchRequestContent(ByVal para() As String)
        If para.Length < 5 Then
            Exit Sub
        End If
        Dim command As Integer = 0
        Dim KeyWords As String = Nothing
        Dim clientDetail As CvClientDetails = Nothing
        Dim requestDate As DateTime
        Dim requestTime As DateTime
        Dim request As CvSearchRequest
        If Integer.TryParse(para(0), command) = False Then
            Exit Sub
        End If
        KeyWords = para(2)
        clientDetail = GetClientDetails(para(3))
        requestDate = ParseDate(para(4))
        requestTime = ParseTime(para(5))
        request = New CvSearchRequest With {.Command = command, .ClientDetails = clientDetail, .RequestDate = requestDate, .RequestTime = requestTime, .KeyWords = KeyWords}
        CvRequestData.SearchRequest.Add(request)
    End Sub

    Private Shared Function GetClientDetails(ByVal clientDetailString As String) As CvClientDetails
        If String.IsNullOrEmpty(clientDetailString) Then
            Return Nothing
        End If
        Dim clientDetailSplits() As String
        Dim power() As Char = New Char() {"\", "@"}
        Dim userName As String = Nothing
        Dim machineName As String = Nothing
        Dim domainName As String = Nothing
        clientDetailSplits = clientDetailString.Split(power)
        Try
            If clientDetailSplits IsNot Nothing Then
                Select Case clientDetailSplits.Length
                    Case 0
                        ' Nothing.
                    Case 1
                        userName = clientDetailSplits(0)
                    Case 2
                        userName = clientDetailSplits(0)
                        machineName = clientDetailSplits(1)
                    Case Else
                        domainName = clientDetailSplits(0)
                        userName = clientDetailSplits(1)
                        machineName = clientDetailSplits(2)
                End Select
            End If
        Catch ex1 As Threading.ThreadAbortException
            Throw ex1
        Catch ex As Exception
            ' ignore this line.
            domainName = clientDetailString
        End Try
        Return New CvClientDetails With {.Domain = domainName, .Machine = machineName, .User = userName}
    End Function

    ''' <summary>
    ''' Expects a file name whose stem is an integer ID. For example, "1234.mp4" gives ID 1234 and
    ''' Extension ".mp4" (dot included), while "intro.mp4" gives Nothing.
    ''' </summary>
    Private Shared Function GetBinaryFileInfo(ByVal fileName As String) As CvBinaryFileInfo
        If String.IsNullOrEmpty(fileName) Then
            Return Nothing
        End If
        Dim id As Integer = 0
        Dim extension As String = Nothing
        If Integer.TryParse(IO.Path.GetFileNameWithoutExtension(fileName), id) = False Then
            Return Nothing
        End If
        extension = IO.Path.GetExtension(fileName)
        Return New CvBinaryFileInfo With {.ID = id, .Extension = extension}
    End Function

    ''' <summary>
    ''' Culture parsing is tried first, and the hand scanner is used only when it fails; any
    ''' exception yields the default DateTime. A culture-parsed value keeps the date TryParse
    ''' assigns, while the scanner's result always carries the date 1 January of year 1.
    ''' </summary>
    Private Shared Function ParseTime(ByVal timeString As String) As DateTime
        Dim result As DateTime = Nothing
        Try
            If DateTime.TryParse(timeString, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.AssumeLocal, result) = False Then
                result = TryToParseTime(timeString)
            End If
            Return result
        Catch ex1 As Threading.ThreadAbortException
            Throw ex1
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects hour digits up to the first non-digit and minute digits up to the next non-digit,
    ''' then stops at the following non-digit, skipping whitespace throughout. Trace for "3:15 PM":
    ''' "3" is the hour, ':' switches to minutes, "15" is the minute, the space is skipped, 'P' ends
    ''' the minutes and 'M' exits the loop. Unless both numbers are found, the result is
    ''' DateTime.MinValue.
    ''' </summary>
    Private Shared Function TryToParseTime(ByVal timeString As String) As DateTime
        Dim isCheckingHour As Boolean = False
        Dim isCheckingMinute As Boolean = False
        Dim hour As Integer = 0
        Dim minute As Integer = 0
        Dim hourString As String = String.Empty
        Dim minuteString As String = String.Empty
        Dim result = DateTime.MinValue

        isCheckingHour = True

        For Each eachChar As Char In timeString.ToCharArray
            If Char.IsWhiteSpace(eachChar) Then
                ' ignore it.
                Continue For
            End If
            If Char.IsNumber(eachChar) Then
                If isCheckingHour Then
                    hourString &= eachChar.ToString
                ElseIf isCheckingMinute Then
                    minuteString &= eachChar.ToString
                End If
                Continue For
            End If
            If isCheckingHour Then
                isCheckingHour = False
                isCheckingMinute = True
                Continue For
            End If
            If isCheckingMinute Then
                isCheckingHour = False
                isCheckingMinute = False
                Continue For
            End If
            Exit For
        Next

        ' And, not AndAlso, so both TryParse calls always run and both outputs are set before the
        ' test.
        If Integer.TryParse(hourString, hour) And Integer.TryParse(minuteString, minute) Then


            ' A "P" or "p" anywhere in the string adds 12 hours to an hour below 12, e.g. "3:15 PM"
            ' gives hour 15 and "12:30 PM" stays at hour 12.
            If (timeString.IndexOf("P") >= 0 Or timeString.IndexOf("p") >= 0) And hour < 12 Then
                hour += 12
            End If

            ' An hour past 23 wraps around, e.g. 25 becomes 1.
            If hour >= 24 Then
                hour = hour Mod 24
            End If
            If minute >= 60 Then
                minute = minute Mod 24
            End If
            If hour < 0 Then
                hour = 0
            End If
            If minute < 0 Then
                minute = 0
            End If
            ' Only the time part carries information; the date is fixed at 1 January of year 1.
            result = New DateTime(1, 1, 1, hour, minute, 0)

        End If
        Return result
    End Function

    ''' <summary>
    ''' Same fallback pattern as ParseTime, using TryToParseDate. An impossible date such as
    ''' 31/02/2023 makes the DateTime constructor in TryToParseDate throw, and the catch here turns
    ''' that into the default DateTime.
    ''' </summary>
    Private Shared Function ParseDate(ByVal dataString As String) As DateTime
        Dim result As DateTime = Nothing
        Try
            If DateTime.TryParse(dataString, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.AssumeLocal, result) = False Then
                result = TryToParseDate(dataString)
            End If
            Return result
        Catch ex1 As Threading.ThreadAbortException
            Throw ex1
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects three digit runs, split by any non-digit, as day, month and year in that order, so
    ''' "25/12/2023" and "25 . 12 . 2023" read alike. Digits after a third separator are ignored,
    ''' and a missing run yields DateTime.MinValue.
    ''' </summary>
    Private Shared Function TryToParseDate(ByVal dateString As String) As DateTime
        Dim isCheckingDay As Boolean = False
        Dim isCheckingMonth As Boolean = False
        Dim isCheckingYear As Boolean = False
        Dim day As Integer = 0
        Dim month As Integer = 0
        Dim year As Integer = 0

        Dim dayString As String = String.Empty
        Dim monthString As String = String.Empty
        Dim yearString As String = String.Empty
        Dim result = DateTime.MinValue

        isCheckingDay = True
        For Each eachChar As Char In dateString.ToCharArray
            If Char.IsWhiteSpace(eachChar) Then
                Continue For
            End If
            If Char.IsNumber(eachChar) Then
                If isCheckingDay Then
                    dayString &= eachChar.ToString
                ElseIf isCheckingMonth Then
                    monthString &= eachChar.ToString
                ElseIf isCheckingYear Then
                    yearString &= eachChar.ToString
                End If
                Continue For
            End If
            If isCheckingDay Then
                isCheckingDay = False
                isCheckingMonth = True
                isCheckingYear = False
                Continue For
            End If
            If isCheckingMonth Then
                isCheckingDay = False
                isCheckingMonth = False
                isCheckingYear = True
                Continue For
            End If
            If isCheckingYear Then
                isCheckingDay = False
                isCheckingMonth = False
                isCheckingYear = False
                Continue For
            End If
            Exit For
        Next

        If Integer.TryParse(dayString, day) = False Then
            Return DateTime.MinValue
        End If
        If Integer.TryParse(monthString, month) = False Then
            Return DateTime.MinValue
        End If
        If Integer.TryParse(yearString, year) = False Then
            Return DateTime.MinValue
        End If

        ' The runs are fitted to a layout. Day-month-year is tried first. If the middle run
        ' exceeds 12, as in "12/25/2023", the first two are swapped to give 25 December 2023. If
        ' neither fits but the last run is 1 to 31, as in "2023-12-25", the runs are read as
        ' year-month-day.
        If day >= 1 And day <= 31 And
                month >= 1 And month <= 12 Then
            result = New DateTime(year, month, day)
        ElseIf day >= 1 And day <= 12 And
            month >= 1 And month <= 31 Then
            result = New DateTime(year, day, month)
        ElseIf month >= 1 And month <= 12 And
                year >= 1 And year <= 31 Then
            result = New DateTime(day, month, year)
        End If
        Return result
    End Function

End Class
