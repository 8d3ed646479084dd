Public Class DvbtTeletextDecoder

#Region "Fields"

  ''' <summary>
  ''' Chapter cut times in 100 ns units, without 0 or the file end.
  ''' </summary>
  Private _splicePoints As Long()
  ''' <summary>
  ''' Added in order to the cut points between the first and last ticked chapters.
  ''' </summary>
  Private _splicePointOffsets As Long()
  ''' <summary>
  ''' One flag per chapter. After Start, chapter i runs from _adjustedSplicePoints(i) to
  ''' _adjustedSplicePoints(i + 1).
  ''' </summary>
  Private _desiredChapters As Boolean()
  Private _srcSrtFileName As String
  Private _targetPath As String
  Private _subtitleDuration As Long ' in 100 ns DShow Time format
  Private _adjustedSplicePoints As Long()
  Private printMsg As Boolean = False
  ''' <summary>
  ''' Number of target files begun, which is also the next index into _targetSrtFileList.
  ''' </summary>
  Private _srtFileIndex As Int16
  Private _targetSrtFileList As ArrayList

#End Region

#Region "Public Methods"

  Public ReadOnly Property AdjustedSplicePoints As Long()
    Get
      Return _adjustedSplicePoints
    End Get
  End Property

  Public Sub New(ByVal splicePoints As Long(), ByVal splicePointOffsets As Long(), ByVal desiredChapters As Boolean(), ByVal _srcSrtFileName As String, ByVal targetPath As String, ByVal targetSrtFileList As ArrayList)
    ' The arrays are stored by reference, so Array.Sort in ValidateAndAdjustSplicePoints reorders
    ' the caller's splicePoints in place.
    _splicePoints = splicePoints
    _splicePointOffsets = splicePointOffsets
    _desiredChapters = desiredChapters
    ' The parameter has the field's name, so Me. is needed to reach the field.
    Me._srcSrtFileName = _srcSrtFileName
    Me._targetPath = targetPath
    _adjustedSplicePoints = splicePoints
    _srtFileIndex = 0
    _targetSrtFileList = targetSrtFileList
  End Sub

  Public Sub Start()
    Log(vbCrLf + "Source srt file: " + _srcSrtFileName)
    Log(vbCrLf)

    Dim j As Int16 = 0
    While j < _splicePoints.Length
      Log("Splice point[" + CType(j, String) + "] = " + CType(_splicePoints(j), String))
      j += 1
    End While
    Log("")
    j = 0
    While j < _desiredChapters.Length
      Log("Desired chapter[" + CType(j, String) + "] = " + CType(_desiredChapters(j), String))
      j += 1
    End While
    Log(vbCrLf)
    j = 0
    If Not IsNothing(_splicePointOffsets) Then
      If _splicePointOffsets.Length > 0 Then
        While j < _splicePointOffsets.Length
          Log("Splice point offset[" + CType(j, String) + "] = " + CType(_splicePointOffsets(j), String))
          j += 1
        End While
      Else
        Log("There is no splice point offset value.")
      End If
    Else
      Log("There is no splice point offset value.")
    End If
    Log(vbCrLf)

    j = 0
    While j < _targetSrtFileList.Count
      Log("Target srt file [" + CType(j, String) + "] = " & _targetSrtFileList(j))
      j += 1
    End While
    Log(vbCrLf + "Target path: " + _targetPath)

    If Not IO.File.Exists(_srcSrtFileName) Then
      Throw New ApplicationException("Could not locate subtitle file: " + _srcSrtFileName)
    End If
    ' Duration is read first because validation drops every cut point at or past it.
    ReadSubtitleFileDuration()
    ValidateAndAdjustSplicePoints()

    ' Insert first (0) and last sequence (subtitleDuration) 
    ' into the adjusted splice point array
    Dim spList As New ArrayList(_adjustedSplicePoints)
    ' New ArrayList(collection) copies the elements, so clearing the old array leaves spList
    ' intact. When no offsets were applied, this also zeroes _splicePoints, which still shares the
    ' array.
    Array.Clear(_adjustedSplicePoints, 0, _adjustedSplicePoints.Length)
    ' 0L, not 0, so the boxed item is a Long. ToArray(GetType(Long)) needs every item to be a
    ' Long, and Equals would not match an Integer 0 to a Long 0.
    spList.Insert(0, 0L)
    spList.Add(_subtitleDuration)
    ' The array is now [0, cut points..., duration], and chapter j runs from element j to element
    ' j + 1. For example, cuts 100 and 200 with duration 500 give [0, 100, 200, 500] and three
    ' chapters.
    _adjustedSplicePoints = spList.ToArray(GetType(Long))

    ' Let's get rid of those equivalent values if exist
    spList = New ArrayList(_adjustedSplicePoints)
    Dim index As Integer
    Do
      index = GetSameSplicePoints(spList) '' find the index of the equivalent splice points
      ' GetSameSplicePoints has already removed the duplicate point, and the matching chapter is
      ' dropped here. Passing -1 does nothing, so the call needs no guard.
      ShiftDesiredChapters(index) ' if the index is valid, shift the _disire chapters array 
    Loop While index <> -1

    _adjustedSplicePoints = spList.ToArray(GetType(Long))

    Log(vbCrLf + "After inserting 0 and subtitle duration to the splice point array.")
    j = 0
    While j < _adjustedSplicePoints.Length
      Log("Final _adjustedSplicePoints[" + CType(j, String) + "] = " + _adjustedSplicePoints(j).ToString())
      j += 1
    End While
    Log(vbCrLf)
    j = 0
    While j < _desiredChapters.Length
      Log("Final _desiredChapters[" + CType(j, String) + "] = " + _desiredChapters(j).ToString())
      j += 1
    End While

    j = 0
    Dim numSrtFiles As Int16 = 0
    While j < _desiredChapters.Length
      If _desiredChapters(j) Then
        numSrtFiles += 1
      End If
      j += 1
    End While
    Log(vbCrLf + "Number of srt file to generate: " + CType(numSrtFiles, String))

    j = 0
    Dim numErrors As Int16 = 0
    While j < _desiredChapters.Length
      If _desiredChapters(j) Then
        ' One target name per ticked chapter, taken in order, so the list must hold at least as
        ' many names as there are ticks.
        Dim targetFileName As String = _targetSrtFileList(_srtFileIndex)
        _srtFileIndex += 1
        Log(vbCrLf + vbCrLf + "[" + CStr(_srtFileIndex) + "] target srt file: " + targetFileName)

        ' _desiredChapters.Length must be at most _adjustedSplicePoints.Length - 1 so that j + 1
        ' stays in range.
        If Not GenerateANewSrtFile(_adjustedSplicePoints(j), _adjustedSplicePoints(j + 1), targetFileName) Then
          numErrors += 1
        End If
      End If
      j += 1
    End While

  End Sub

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Generate a new srt file based on new chapter with time stamp range defined by startTimeStamp and stopTimeStamp
  ''' Assumption: Target start time stamp >= Source start time stamp AND Target stop time stamp <= Source stop time stamp
  ''' </summary>
  ''' <param name="startTimeStamp"></param>
  ''' <param name="stopTimeStamp"></param>
  ''' <param name="targetSrtFileName"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function GenerateANewSrtFile(ByVal startTimeStamp As Long, ByVal stopTimeStamp As Long, ByVal targetSrtFileName As String) As Boolean
    ' Writes the cues from startSrtLine through stopSrtLine, numbered from 1, with every time
    ' moved back by offset, the chapter start. For example, a cue at 00:10:05,500 in a chapter
    ' starting at 00:10:00,000 is written as 00:00:05,500. Returns False when the range is not
    ' found; I/O errors are logged and rethrown.
    Dim firstSrtLineNumber As Long ' it is a line number so should has a max value of 2147483647
    Dim startReadPos As Long ' read file start position (byte)
    Dim startSrtLine As String ' a text line which shows the start and stop time
    Dim stopSrtLine As String  ' a text line which shows the start and stop time
    Dim offset As Long
    Log("[" + CType(_srtFileIndex, String) + "] Start Time Stamp = [" + CType(startTimeStamp, String) + "] - " + ConvertDShowTimeToSrtTime(startTimeStamp))
    Log("[" + CType(_srtFileIndex, String) + "] Stop Time Stamp  = [" + CType(stopTimeStamp, String) + "] - " + ConvertDShowTimeToSrtTime(stopTimeStamp))
    Log("[" + CType(_srtFileIndex, String) + "] Target srt file  = [" + targetSrtFileName + "]")

    If Not LocateSpliceRangeInSrtFile(startTimeStamp, stopTimeStamp, startSrtLine, stopSrtLine, offset, firstSrtLineNumber, startReadPos) Then
      Return False
    End If

    If startSrtLine.Trim.Equals(stopSrtLine) Then
      Log(vbCrLf + "[" + CStr(_srtFileIndex) + "] Located srt start line is the same as the end srt line: " + startSrtLine)
      Return False
    End If

    Log(vbCrLf + "[" + CStr(_srtFileIndex) + "] Located srt start line: [" + startSrtLine + "]")
    Log("[" + CStr(_srtFileIndex) + "] Located srt end line: [" + stopSrtLine + "]")
    Log("[" + CStr(_srtFileIndex) + "] time stamp offset: " + CType(offset, String) + ", " + ConvertDShowTimeToSrtTime(offset))

    Dim found As Boolean = False
    Dim accLineNum As Int16 = 0
    Dim sbSection As New Text.StringBuilder
    ' Declared Object, so += and & on it are late bound.
    Dim newLineNum As Object = 0

    ' The flags below are for dealing with sudden loss of line number after start time line
    Dim trackPause As Boolean = True
    Dim skipReadLine As Boolean = False
    Dim srcline As String
    Dim lln As String = Nothing ' last line number
    Dim nextLinePeeked As String 'used in seeking ahead to check if the next read line is a line number

    Dim writer As IO.StreamWriter
    Dim reader As IO.StreamReader
    Dim success As Boolean

    Try
      ' The target file is created here, before any line is copied.
      writer = New IO.StreamWriter(targetSrtFileName)
      writer.AutoFlush = True
      reader = New IO.StreamReader(_srcSrtFileName)
      ' The lines before the start time line are skipped, so the first ReadLine in the loop
      ' returns startSrtLine.
      For skipCount As Long = 1 To startReadPos
        reader.ReadLine()
      Next
      Do
        trackPause = True  ' Set to default value
        If Not skipReadLine Then ' this section deals with sudden loss of line number in the source srt file
          srcline = reader.ReadLine() ' read another line
        Else
          skipReadLine = False ' this line is not skipped actually, we need to read it now
        End If

        If IsNothing(srcline) Then
          Log("Reached subtitle file EOF")
          Exit Do
        End If

        '' Section-1: Start of copy operation
        If srcline.Equals(startSrtLine) Then ' when an exact match is encountered
          newLineNum = 1
          Log("[" + CType(_srtFileIndex, String) + "] First srt line to copy: " + srcline + vbCrLf)
          ' found is set in this same pass, so the start time line itself is also written by the
          ' copy section below, with number 1.
          found = True
        ElseIf srcline.Equals(stopSrtLine) Then
          '' Section-2: Handles copy operation till we encounter stopSrtline
          ' found the stop line
          Log("[" + CType(_srtFileIndex, String) + "] Last line to copy " + srcline)
          ' create a new last timeline item where srcEndTimeStamp = unchanged, destStartTimeStamp = unchanged + offset
          ' copy string up to this last time line, but keep count of number of lines until this marker 
          ' and then do a read-ahead of the last sequence (textual presentation)
          Dim targetStartTimeStamp As Long = 0, targetStopTimeStamp As Long = 0
          ParseSrtTimeLine(srcline, targetStartTimeStamp, targetStopTimeStamp)
          If targetStartTimeStamp >= stopTimeStamp Then
            ' This cue starts after the chapter end, so only the cues already collected are written.
            writer.Write(sbSection.ToString)
            sbSection.Remove(0, sbSection.Length)
            Exit Do
          End If
          targetStartTimeStamp -= offset  ' adjust the start control time stamp 
          If targetStartTimeStamp < 0 Then ' this should not be needed unless the control_start_TimeStamp is behind the offset time
            targetStartTimeStamp = 0 ' reset the start time stamp to zero
          End If
          ' The last cue keeps its shifted start but is cut off at the chapter end.
          targetStopTimeStamp = stopTimeStamp - offset
          Dim startTimeString As String = ConvertDShowTimeToSrtTime(targetStartTimeStamp)
          Dim stopTimeString As String = ConvertDShowTimeToSrtTime(targetStopTimeStamp)
          sbSection.Append(newLineNum & vbCrLf)
          sbSection.Append(startTimeString + " --> " + stopTimeString & vbCrLf)
          Dim previousLine As String = ""
          Dim currentSrtLine As String = Nothing
          Dim nextSrtLine As String = ""
          ' One line of lookahead: a line is added only once the line after it is known not to be
          ' a time line. This leaves out the entry number just before the next time line.
          Do
            If IsNothing(currentSrtLine) Then
              currentSrtLine = reader.ReadLine()
              If IsNothing(currentSrtLine) Then
                Exit Do
              End If
            End If
            nextSrtLine = reader.ReadLine()
            ' At end of file the last line is added without a line break.
            If IsNothing(nextSrtLine) Then
              previousLine += currentSrtLine
              Exit Do
            ElseIf nextSrtLine.IndexOf("-->") <> -1 Then
              Exit Do
            Else
              previousLine += currentSrtLine + vbCrLf
              currentSrtLine = nextSrtLine
            End If
          Loop While Not IsNothing(srcline)
          sbSection.Append(previousLine & vbCrLf)
          writer.Write(sbSection.ToString)
          ' Reuse the StringBuilder after the write operation
          sbSection.Remove(0, sbSection.Length)
          found = False
          Exit Do '' this is the end copy point
        End If

        If found Then
          '' Section-3: This handles the actual copy operation

          '' Section-3.A: Here we process the start time lines in srt file
          If srcline.IndexOf("-->") <> -1 Then
            '' Here we process the time line in srt file
            Dim tl_start As Long = 0, tl_stop As Long = 0
            ParseSrtTimeLine(srcline, tl_start, tl_stop)
            tl_start -= offset
            ' A cue that began before the chapter cut starts at 00:00:00,000.
            ' ConvertDShowTimeToSrtTime throws on negative times.
            If tl_start < 0 Then
              tl_start = 0
            End If
            tl_stop -= offset
            Dim u_startTimeString As String = ConvertDShowTimeToSrtTime(tl_start)
            Dim u_stopTimeString As String = ConvertDShowTimeToSrtTime(tl_stop)
            ' create a new file time line at first
            sbSection.Append(newLineNum & vbCrLf)
            newLineNum += 1
            sbSection.Append(u_startTimeString + " --> " + u_stopTimeString & vbCrLf)
            accLineNum += 2

          Else
            '' Section-3.B: Here we process the teletext entries in the srt file
            ' When we first open a new srt file, when all teletext entries are meant for a chapter (teletext presentation)
            ' we did not include the teletext sequence number, the assumption is that they would always be 1,2,3 etc, but
            ' this is not the case. There have been instances of this conjecture to fail, as that there can be a gab in
            ' teletext sequence number when there is no corresponding subtitle item to be displayed. To counter this, we 
            ' need to copy the sequence number with each chapter as we want to retain the integrity of the srt file with 
            ' respect to chapter related teletext entries

            Dim curSrcLineNumber As Int64
            Try
              ' A line that parses as a whole number is taken as an entry number, and the next
              ' line is read ahead to check it. Any other text throws, and the catch leaves
              ' trackPause True so the line is copied as text.
              curSrcLineNumber = Convert.ToInt64(srcline)
              ' Here we have accepted an integer, we have to test if the next line conforms with the time line pattern
              ' As we will use reader.EndofStream property later so we should read the next line now. If we read next line
              ' before we read the current line, it can mess with the file pointer or stream.
              If reader.Peek >= 0 Then
                nextLinePeeked = reader.ReadLine()
              End If
              Log("[" + CStr(_srtFileIndex) + "] nextLinePeeked = " + nextLinePeeked)
              skipReadLine = True ' set this flag to skip the normal read line at the beginning of do-loop
              ' now we need to test the next line for a time signature

              ' We should make further test to ensure that srcline value is a line number rather than an encoding 
              ' representation of Hanzi input
              If nextLinePeeked.Trim.IndexOf("-->") = -1 Then
                sbSection.Append(srcline & vbCrLf)
                accLineNum += 1
              End If
              trackPause = False ' as we have foreseen and corrected the problem, we turn off the flag
              ' With skipReadLine set, the next pass takes this peeked line without reading, so it
              ' still goes through the start and stop line checks.
              srcline = nextLinePeeked ' assigned the next line (after line number) to srcline
            Catch ex As Exception
              ' Nothing should be done here, we can simply exit and let the rest of the routine do the processing as normal
            End Try

            If trackPause Then ' We can revert this piece of code when we have dealt with all instances of Teletext lines
              sbSection.Append(srcline & vbCrLf)
              accLineNum += 1
            End If

          End If
          ' Text is written in batches of about 500 lines. accLineNum counts the lines appended
          ' since the last write.
          If accLineNum >= 500 Then
            writer.Write(sbSection.ToString)
            ' Reuse the StringBuilder after the write operation
            sbSection.Remove(0, sbSection.Length)
            accLineNum = 0
          End If
        End If

        lln = srcline  '' capture the line number


      Loop While Not IsNothing(srcline)

      Log("[" + CType(_srtFileIndex, String) + "] " + targetSrtFileName + " is generated successfully")
      success = True
    Catch ex As Exception
      Log("[" + CType(_srtFileIndex, String) + "] Encountered an exception in SpliceSrtFile" + vbCrLf + ex.ToString)
      Throw ex
    Finally
      If Not IsNothing(writer) Then
        writer.Close()
        writer = Nothing
      End If
      If Not IsNothing(reader) Then
        reader.Close()
        reader = Nothing
      End If
    End Try

    Return success
  End Function


  ''' <summary>
  ''' returns break in subtitle presentation or last line of the subtitle file, accompanied by
  ''' interval between original subtitle start time and new start time (offset), exact match case
  ''' returns break after subtitle presentation completion, partial match case, otherwise rturns 0
  ''' </summary>
  ''' <param name="startTimeStamp">Timestamp of chapter start of presentation in DShow format in 100nS units</param>
  ''' <param name="stopTimeStamp">Timestamp of presentation end/subtitle file end in DShow format in 100nS units</param>
  ''' <param name="offset">Variable to store time interval (with startTimeStamp as default or shortest time to break),
  ''' this value will be updated in the event that break occurs midway in presentation</param>
  ''' <param name="firstSrtLineNumber">Variable to store entry number before subtitle presentation breaks or line number;
  ''' in the event that break occurs midway in presentation, splee point teletext will carry the entry number of the master
  ''' translation</param>
  ''' <returns>Return true if time stamps pass validation check, subtitle file is not empty and the
  ''' chapter start timestamp (startTimeStamp) is matched within the subtitle file OR chapter start
  ''' timestamp less trhan subtitle file start timestamp and the chapter end timestamp (stopTimeStamp)
  ''' is matched within the subtitle file, in all other cases return false</returns>
  ''' <remarks></remarks>
  Private Function LocateSpliceRangeInSrtFile(ByVal startTimeStamp As Long, ByVal stopTimeStamp As Long, ByRef startSrtLine As String, ByRef stopSrtLine As String, ByRef offset As Long, ByRef firstSrtLineNumber As Long, ByRef startReadPos As Long) As Boolean
    Dim lineNumber As Long = 0
    Dim reader As IO.StreamReader
    Dim previousLine As String ' the line read before the current one, which holds the entry number of a time line
    Try
      ' Find start and end time indices which signify the time boundary of a horizon
      Dim startTimeString As String = ConvertDShowTimeToSrtTime(startTimeStamp) ' to be used for localizing new chapter start timestamp on original subtitle file
      Dim stopTimeString As String = ConvertDShowTimeToSrtTime(stopTimeStamp) ' to be used for localizing new chapter end timestamp on original subtitle file
      Log("[" + CType(_srtFileIndex, String) + "] Searching for startTimeStamp: " + (startTimeStamp).ToString() + "(" + startTimeString + ") in " + _srcSrtFileName + "...")

      reader = New IO.StreamReader(_srcSrtFileName)

      Dim line As String
      Dim trackChapterStart As Boolean = True
      Dim posTracker As Long = 0  ' to keep track of the current read position in terms of Byte(s) in the source file
      ' If the file ends before a stop line is found, the loop exits and the function returns its
      ' default value, False.
      Do
        line = reader.ReadLine
        If IsNothing(line) Then
          Log("Reached srt EOF.")
          Exit Do
        End If

        ' The byte position counts characters plus two for CR LF, so it equals the file offset
        ' only when every line ends in CR LF and every character takes one byte.
        ' GenerateANewSrtFile does not use this value; it skips startReadPos lines instead.
        posTracker += line.Length + 2  ' always update which is an increment on the previous value
        lineNumber += 1

        If line.IndexOf("-->") <> -1 Then
          Dim scanStartTimeStamp As Long = 0
          Dim scanStopTimeStamp As Long = 0
          ParseSrtTimeLine(line, scanStartTimeStamp, scanStopTimeStamp)
          ' trackChapterStart changes only inside this branch, so the start line is never tested
          ' as a stop line. The stop search begins at the next time line.
          If trackChapterStart Then  ' we track chapter start until we find our target
            If startTimeStamp = scanStartTimeStamp Then ' This is a perfect match, generate everything before this start time stamp as a pre-roll. After generating the pre-roll, we need to search for the end stamp.
              offset = startTimeStamp ' offset = 0
              Log("[" + CType(_srtFileIndex, String) + "] Target start time stamp is equal to srt_start_time: " + line)
              startSrtLine = line
              ' The line before a time line must be its entry number. Otherwise CLng throws and
              ' the catch returns False.
              firstSrtLineNumber = CLng(previousLine)
              trackChapterStart = False
              ' startReadPos counts the lines before the time line, not its entry number, so the
              ' first line read back in GenerateANewSrtFile equals startSrtLine.
              startReadPos = lineNumber - 1
              Log("[" + CType(_srtFileIndex, String) + "] Start reading position in source srt file: " + CType(startReadPos, String))
              Log(vbCrLf + "[" + CType(_srtFileIndex, String) + "] Searching for stopTimeStamp: (" + stopTimeString + ") in " + _srcSrtFileName + "...")
            ElseIf scanStartTimeStamp < startTimeStamp And startTimeStamp < scanStopTimeStamp Then ' find a partial match
              offset = startTimeStamp
              Log("[" + CType(_srtFileIndex, String) + "] Target start time stamp is in the middle of [srt_start_time(" + CType(scanStartTimeStamp, String) + "), srt_stop_time(" + CType(scanStopTimeStamp, String) + ")]: " + line)
              startSrtLine = line
              firstSrtLineNumber = CLng(previousLine)
              startReadPos = lineNumber - 1
              Log("[" + CType(_srtFileIndex, String) + "] Start reading position in source srt file: " + CType(startReadPos, String))
              trackChapterStart = False
              ' after the offset is applied everything comes after this entry is to included in the detail section
              ' detail sections has one extra entry for pre-roll at the beginning
              Log(vbCrLf + "[" + CType(_srtFileIndex, String) + "] Searching for stopTimeStamp: (" + stopTimeString + ") in " + _srcSrtFileName + "...")
            ElseIf startTimeStamp < scanStartTimeStamp Then  ' Target start time stamp has been missed and subscan is required

              Log("[" + CType(_srtFileIndex, String) + "] Target start time stamp could not be found! srt_start_time = [" + CType(scanStartTimeStamp, String) + "], " + line)
              offset = startTimeStamp
              startSrtLine = line
              firstSrtLineNumber = CLng(previousLine)
              startReadPos = lineNumber - 1
              Log("[" + CType(_srtFileIndex, String) + "] Start reading position in source srt file: " + CType(startReadPos, String))
              trackChapterStart = False
              If stopTimeStamp < scanStartTimeStamp Then ' both start and stop time stamp are earlier than srt_start_time, no subtitle entry found
                Log("[" + CType(_srtFileIndex, String) + "] Both start and stop time stamp are earlier than srt_start_time, i.e. There is not subtitle content found !")
                Return False
              End If
              Log(vbCrLf + "[" + CType(_srtFileIndex, String) + "] Searching for stopTimeStamp: (" + stopTimeString + ") in " + _srcSrtFileName + "...")
            End If

          Else  ' after finding chapter start, we track chapter stop
            ' And binds tighter than Or, so this reads as an exact stop match, or a stop strictly
            ' inside this cue.
            If stopTimeStamp = scanStopTimeStamp Or scanStartTimeStamp < stopTimeStamp And stopTimeStamp < scanStopTimeStamp Then ' exact match, or found a match with middle
              If stopTimeStamp = scanStopTimeStamp Then
                Log("[" + CType(_srtFileIndex, String) + "] Target stop time stamp is equal to srt_stop_time: " + line)
              Else
                Log("[" + CType(_srtFileIndex, String) + "] Target stop time stamp is in the middle of [srt_start_time, srt_stop_time]: " + line)
              End If

              stopSrtLine = line
              ' When the search for end time stamp finished, exit the function immediately
              Return True  ''OK, we've found all desired index for start/end of the splice

            ElseIf stopTimeStamp < scanStartTimeStamp Then ' the scanStartPosition > stopTimeStamp
              Log("[" + CType(_srtFileIndex, String) + "] Target stop time stamp could not be found! srt_start_time = [" + CType(scanStartTimeStamp, String) + "], " + line)
              stopSrtLine = line
              Return True  ''OK, we've found all desired index for start/end of the splice
            End If
          End If

        End If

        previousLine = line
      Loop While Not IsNothing(line)
    Catch ex As Exception
      Log("[" + CType(_srtFileIndex, String) + "] Encountered an exception in LocateSpliceRangeInSrtFile, lineNum = " + CType(lineNumber, String) + vbCrLf + ex.ToString)
      ' Any error, including a malformed time line, makes this chapter fail before its file is
      ' opened.
      Return False
    Finally
      If Not IsNothing(reader) Then
        reader.Close()
        reader = Nothing
      End If
    End Try

  End Function


  Private Sub ValidateAndAdjustSplicePoints()

    Log(vbCrLf + "Validating and adjusting splice points...")

    ' First of all, sort the splice point array?
    Dim i As Int16
    ' Only the cut points are reordered. Tick i then belongs to the chapter ending at the i-th
    ' point in sorted order.
    Try
      Log("Sorting splice points in ascending order...")
      ' It is possible some of the splice point values goes wrong or
      ' out of sync. For instance, in the following situation (from sample recordings)
      ' the 2nd chapter mark(107898687) is out of place and causes all the srt file 
      ' after the second one having a splice point mismatch (off by one).
      ' The error will relfect on the action part.
      ' 0
      '75822008 ' first srt line is 147
      '107898687 ' 149, should be 225, 103 entries behind
      '119117663 ' 303
      '130262635 ' 461, spliceCount 7, 213 entries behind
      '138200191 '611 
      '138760070
      ' we need to re-order it 

      ' Step 1: Sort the chapter data based upon the timestamp from low to high
      ' Step 2: spikes in the wrong placed index would be resolved as well, when the load of the chapter data is 
      ' done in ascending order

      Array.Sort(_splicePoints)
    Catch ex As Exception
      Log(ex.ToString)
      Throw ex
    End Try

    ' Remove those that are after the last chapter
    i = 0
    Dim indexOfFirstChapterOutsideRange As Integer = -1
    Dim spliceList As New ArrayList
    Log(vbCrLf + "Checking splice points against subtitle duration...")
    ' Points are sorted, so the first one at or past the duration means every later one is too,
    ' and the scan stops there.
    While i < _splicePoints.Length
      If _splicePoints(i) < 0 Then
        _splicePoints(i) = 0
      ElseIf _splicePoints(i) >= _subtitleDuration Then
        Log("_splicePoints[" + i.ToString() + "]: " + CType(_splicePoints(i), String) + " > subtitle duration: " + CType(_subtitleDuration, String))
        indexOfFirstChapterOutsideRange = i
        Exit While
      End If
      spliceList.Add(_splicePoints(i))
      i += 1
    End While
    ' Copy the validated splice point  to the _splicePoints array.
    _splicePoints = spliceList.ToArray(GetType(Long))

    Log(vbCrLf + "After checking splice points against subtitle duration")
    i = 0
    If _splicePoints.Length > 0 Then
      While i < _splicePoints.Length
        Log("Splice point[" + CType(i, String) + "] = " + CType(_splicePoints(i), String))
        i += 1
      End While
    Else
      Log("Splice points are empty.")
    End If

    ' From here both fields refer to the same array, so offsets added to _adjustedSplicePoints
    ' below also change _splicePoints.
    _adjustedSplicePoints = _splicePoints

    ' Desired chapter modification (after removing the redundant chapter314314962 
    ' at the end of splice point array)
    If indexOfFirstChapterOutsideRange > -1 Then
      ' Remove those chapters' index is greater than indexOfFirstChapterOutsideRange
      ' Copy all of the ticked chapters top the indexOfFirstChapterOutsideRange index
      Log(vbCrLf + "Changing desired chapters...")
      Dim tempDC As New ArrayList
      ' Keeps ticks 0 through this index inclusive, since k remaining cut points bound k + 1
      ' chapters. For example, with cuts 100, 200, 900 and duration 500, two cuts remain and ticks
      ' 0 to 2 are kept.
      For x As Integer = 0 To indexOfFirstChapterOutsideRange
        tempDC.Add(_desiredChapters(x))
      Next
      _desiredChapters = tempDC.ToArray(GetType(Boolean))

      i = 0
      While i < _desiredChapters.Length
        Log("New Desired chapter[" + CType(i, String) + "] = " + CType(_desiredChapters(i), String))
        i += 1
      End While
      Log(vbCrLf)
    Else
      Log(vbCrLf + "No need to change desired chapters." + vbCrLf)
    End If

    'adjust the splice point values with given offset for each chapter 
    i = 0
    Dim nonZeroFirstIndex As Int16 = -1 ' this is the firs (index) element in the desired chapter arra, whose value is true (ticked)
    Dim nonZeroLastIndex As Int16 = -1 ' this is the last (index) element in the desired chapter arra, whose value is true (ticked)
    While i < _desiredChapters.Length
      If _desiredChapters(i) Then
        nonZeroFirstIndex = i
        Exit While
      End If
      i += 1
    End While
    ' With nothing ticked, no offsets are applied and Start writes no file.
    If nonZeroFirstIndex = -1 Then ' all chapters are unticked
      Log("All chapters are unticked")
      Exit Sub
    Else
      Log("nonZeroFirstIndex = " + nonZeroFirstIndex.ToString)
    End If

    i = _desiredChapters.Length - 1
    While i >= 0
      If _desiredChapters(i) Then
        nonZeroLastIndex = i
        Exit While
      End If
      i -= 1
    End While
    If nonZeroLastIndex = -1 Then ' all chapters are locked, which shouldn't happen
      Throw New ApplicationException("Something is wrong here")
    Else
      Log("nonZeroLastIndex = " + nonZeroLastIndex.ToString)
    End If

    ' This section deals with applying offset to the chapter start and stop timestamp and create a desired chapter
    ' range at this intervene value
    Dim lenNonZeroPart As Int16 = nonZeroLastIndex - nonZeroFirstIndex + 1
    Dim newdc As Boolean()
    newdc = Array.CreateInstance(GetType(Boolean), lenNonZeroPart)
    Array.Copy(_desiredChapters, nonZeroFirstIndex, newdc, 0, lenNonZeroPart)

    ' if we really need to apply offset to splice points, we need this part
    lenNonZeroPart = nonZeroLastIndex - nonZeroFirstIndex
    Dim newsp As Long()
    If lenNonZeroPart > 0 AndAlso Not IsNothing(_splicePointOffsets) Then
      Log(vbCrLf + "Applying offset to each splice point")
      ' Copies the cut points from the end of the first ticked chapter to the start of the last
      ' one. For ticks at chapters 1 and 3, lenNonZeroPart is 2 and the points at 1 and 2 receive
      ' offsets 0 and 1.
      newsp = Array.CreateInstance(GetType(Long), lenNonZeroPart)
      Array.Copy(_splicePoints, nonZeroFirstIndex, newsp, 0, lenNonZeroPart)
      ' Now we are ready to apply offset to the adjusted splice point
      Dim currentOffset As Integer = 0 ' 0 indicate that the offset array has not been applied
      Dim offIndex As Int16
      i = 0
      Log(vbCrLf)
      While i < _splicePoints.Length
        Dim found As Boolean = False
        For offIndex = 0 To newsp.Length - 1
          'if new array contains this time stamp
          If newsp(offIndex) = _splicePoints(i) Then
            ' Offsets are used in order, one per matched point, so _splicePointOffsets must hold
            ' at least lenNonZeroPart values. Points are matched by value.
            _adjustedSplicePoints(i) += _splicePointOffsets(currentOffset)
            currentOffset += 1
            found = True
            Exit For
          End If
        Next

        If found Then
          Log("Adjusted splice point at " + CType(i, String) + " = " + CType(_adjustedSplicePoints(i), String))
        End If
        i += 1
      End While

      ' Again, remove those that are after the last chapter
      i = 0
      indexOfFirstChapterOutsideRange = -1
      spliceList.Clear()
      spliceList = Nothing
      spliceList = New ArrayList
      Log(vbCrLf + "Again, checking splice points against subtitle duration...")
      ' Offsets can move points below zero or past the duration, so the range check and tick
      ' trimming are repeated.
      While i < _adjustedSplicePoints.Length
        If _adjustedSplicePoints(i) < 0 Then
          ' _splicePoints is still the same array as _adjustedSplicePoints here, so this also sets
          ' the adjusted value to 0 before it is added to the list.
          _splicePoints(i) = 0
        ElseIf _adjustedSplicePoints(i) >= _subtitleDuration Then
          Log("_adjustedSplicePoints[" + i.ToString() + "]: " + CType(_adjustedSplicePoints(i), String) + " > subtitle duration: " + CType(_subtitleDuration, String))
          indexOfFirstChapterOutsideRange = i
          Exit While
        End If
        spliceList.Add(_adjustedSplicePoints(i))
        i += 1
      End While
      ' Copy the validated splice point  to the _splicePoints array.
      _adjustedSplicePoints = spliceList.ToArray(GetType(Long))

      Log(vbCrLf + "After checking splice points against subtitle duration")
      i = 0
      If _adjustedSplicePoints.Length > 0 Then
        While i < _adjustedSplicePoints.Length
          Log("_adjustedSplicePoints[" + CType(i, String) + "] = " + CType(_adjustedSplicePoints(i), String))
          i += 1
        End While
      Else
        Log("Splice points are empty.")
      End If

      ' Desired chapter modification (after removing the redundant chapter314314962 
      ' at the end of splice point array)
      If indexOfFirstChapterOutsideRange > -1 Then
        ' Remove those chapters' index is greater than indexOfFirstChapterOutsideRange
        ' Copy all of the ticked chapters top the indexOfFirstChapterOutsideRange index
        Log(vbCrLf + "Changing desired chapters...")
        Dim tempDC As New ArrayList
        For x As Integer = 0 To indexOfFirstChapterOutsideRange
          tempDC.Add(_desiredChapters(x))
        Next
        _desiredChapters = tempDC.ToArray(GetType(Boolean))

        i = 0
        While i < _desiredChapters.Length
          Log("New Desired chapter[" + CType(i, String) + "] = " + CType(_desiredChapters(i), String))
          i += 1
        End While
        Log(vbCrLf)
      Else
        Log(vbCrLf + "No need to change desired chapters." + vbCrLf)
      End If
    Else
      ' no need to apply offset to splice points
      Log(vbCrLf + "No need to apply offset to each splice point")
    End If

  End Sub

  ''' <summary>
  ''' Given a timestamp line in the format of 
  ''' 00:54:21,240 --> 00:54:24,200
  ''' this method will parse the srt_start, srt_stop timestamp followed by repackaging into a DShow time format
  ''' </summary>
  ''' <param name="timeLine"></param>
  ''' <param name="startTimeStamp"></param>
  ''' <param name="stopTimeStamp"></param>
  ''' <remarks></remarks>
  Private Sub ParseSrtTimeLine(ByVal timeLine As String, ByRef startTimeStamp As Long, ByRef stopTimeStamp As Long)
    Try
      If IsNothing(timeLine) Then
        Throw New ArgumentException("ValidateAndAdjustSplicePoints(): pass-in parameter referers to a NULL reference")
      End If
      timeLine = timeLine.Trim()
      ' Splits on single spaces, so the line must be exactly "start --> stop" with one space on
      ' each side. Anything else throws.
      Dim elements As String() = timeLine.Split(" "c)
      Dim srt_start As String
      Dim srt_stop As String
      If elements.Length <> 3 Then
        Throw New ApplicationException("Current textual line contains invalid characters.")
      End If
      srt_start = elements(0).Trim
      srt_stop = elements(2).Trim
      startTimeStamp = ConvertSrtTimeToDShowTime(srt_start)
      stopTimeStamp = ConvertSrtTimeToDShowTime(srt_stop)
    Catch ex As Exception
      Log("Encountered an exception in ParseSrtTimeLine" + vbCrLf + ex.ToString)
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Converts a DVBT subtitle (.srt) based time string (E.g. 00:42:01,390) in discontinuous and redundant 60 base into
  ''' a presentation time stamp in DirectShow (DShow) time format (continuous)
  ''' </summary>
  ''' <param name="ts">Time string in the format 00:42:01,390 stored in the subtitle file</param>
  ''' <returns>Time stamp in DShow time format</returns>
  ''' <remarks>10000000 units of DShow time format equals to 1 second</remarks>
  Private Function ConvertSrtTimeToDShowTime(ByVal ts As String) As Long
    Dim retval As Long
    Try
      ' time stamp in dshow time format takes care of miliseconds at the end
      If IsNothing(ts) Then
        Throw New ApplicationException("ConvertSrtTimeToDShowTime(): pass-in parameter referers to a NULL reference")
      End If
      Dim tmp As String() = ts.Split(","c)
      Dim ms As Int16 = Convert.ToInt16(tmp(1))
      Dim tmp2 As String = tmp(0)
      Dim seps As Char() = {":"c}
      Array.Clear(tmp, 0, tmp.Length)
      tmp = tmp2.Split(seps)
      Dim hrs As String = tmp(0)
      Dim min As String = tmp(1)
      Dim sec As String = tmp(2)
      ' For example, 00:54:21,240 gives 3261 × 1000 + 240 = 3261240 ms, and times 10000 that is
      ' 32612400000 units of 100 ns.
      retval = (CType(hrs, Double) * 3600 + (CType(min, Double) * 60) + CType(sec, Double)) * 1000 + ms
      retval = retval * 10000
    Catch ex As Exception
      Throw ex
    End Try
    Return retval
  End Function

  ''' <summary>
  ''' Converts presentation time stamp in DirectShoe (DShow) time format into a typical DVBT subtitle (.srt) based
  ''' time format ala 00:42:01,390
  ''' </summary>
  ''' <param name="pts">Time stamp in DShow time format</param>
  ''' <returns>Time stamp string in 00:42:01,390 format</returns>
  ''' <remarks>10000000 units of DShow time format equals to 1 second</remarks>
  Private Function ConvertDShowTimeToSrtTime(ByVal pts As Long) As String
    ' Negative times throw, which is why callers clamp shifted start times to zero first.
    If pts < 0 Then
      Throw New ApplicationException("pass-in an invalid time stamp: " + CType(pts, String))
    End If

    Dim hrsStr As String, minStr As String, secStr As String, msStr As String
    ' time stamp in dshow time format takes care of miliseconds at the end
    Dim hrsInSecs As Long = 36000000000
    Dim minInSecs As Long = 600000000
    Dim q As Int16
    If pts >= hrsInSecs Then
      q = CInt(pts \ hrsInSecs)
      If q < 10 Then
        hrsStr = "0"
      End If
      hrsStr += q.ToString()
      pts = pts Mod hrsInSecs
    Else
      hrsStr = "00"
    End If

    If pts >= minInSecs Then
      q = CInt(pts \ minInSecs)
      If q < 10 Then
        minStr = "0"
      End If
      minStr += q.ToString()
      pts = pts Mod minInSecs
    Else
      minStr = "00"
    End If

    ' For example, 32612400000 splits into 0 hours, 54 minutes, 21 seconds and 240 ms, written
    ' 00:54:21,240.
    If pts >= Constants.ONE_HUNDRED_NANO_SECS Then
      q = CInt(pts \ Constants.ONE_HUNDRED_NANO_SECS)
      If q < 10 Then
        secStr = "0"
      End If
      secStr += q.ToString()
      pts = pts Mod Constants.ONE_HUNDRED_NANO_SECS
    Else
      secStr = "00"
    End If

    ' Milliseconds are padded to three digits, so 5 becomes 005 and 45 becomes 045.
    q = CInt(pts \ 10000)
    If q < 10 Then
      msStr = "00"
    ElseIf q < 100 Then
      msStr = "0"
    End If
    msStr += q.ToString()

    Return hrsStr + ":" + minStr + ":" + secStr + "," + msStr
  End Function

  Private Sub ReadSubtitleFileDuration()
    Dim reader As IO.StreamReader
    Dim line As String
    Dim lastTimeLine As String
    Try
      Log(vbCrLf + "Reading subtitle file duration...")
      reader = New IO.StreamReader(_srcSrtFileName)
      ' Only the last 256 bytes are scanned, and the first line read after the seek is dropped
      ' because it may start mid-line. The last time line must therefore lie within that tail.
      If reader.BaseStream.Length > 256 Then
        reader.BaseStream.Seek(-256, IO.SeekOrigin.End)
      Else
        reader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
      End If
      ' Read last few lines.
      line = reader.ReadLine
      Do
        line = reader.ReadLine()
        If Not IsNothing(line) Then
          If line.IndexOf("-->") <> -1 Then
            lastTimeLine = line
          End If
        End If
      Loop While Not IsNothing(line)

      Log("Last srt time line  = " + lastTimeLine)
      Dim stamp As Long = 0
      Dim stamp100ns As Long = 0
      ' If no time line was found, lastTimeLine is Nothing and ParseSrtTimeLine throws.
      ParseSrtTimeLine(lastTimeLine, stamp, stamp100ns)

      ' The duration is the stop time of the last cue.
      _subtitleDuration = stamp100ns
      Log("subtitle file duration = " + CType(_subtitleDuration, String))
    Catch ex As Exception
      Log("Encountered an exception in ReadSubtitleFileDuration" + vbCrLf + ex.ToString)
      Throw ex
    Finally
      If Not IsNothing(reader) Then
        reader.Close()
        reader = Nothing
      End If
    End Try
  End Sub

  Private Sub Log(ByVal msg As String)
    CaptureAndConvert.Utilities.Logger.Log(msg)
  End Sub


  ''' <summary>
  ''' This method tests if the same value appear in the splice point list. If the result is true,
  ''' the index of the first equivalent value, excluding the original value (first appearance), is 
  ''' returned. If the result is false,  -1 is returned.
  ''' </summary>
  ''' <param name="spList">An array list containing splice points</param>
  ''' <returns>The index of the latest equivalent splice point in spList</returns>
  ''' <remarks></remarks>
  Private Function GetSameSplicePoints(ByRef spList As ArrayList) As Integer
    ' Finds the first value that has a later copy and removes that last copy. With no duplicate,
    ' latestIndex ends as Count - 1 from the final element, so the Else branch returns -1. A
    ' duplicate whose last copy is the final element is also left in place and returns -1. For
    ' example, [0, 100, 100, 500] loses index 2 and returns 2.
    Dim latestIndex As Integer = -1
    Dim previousIndex As Integer = -1

    If IsNothing(spList) Then
      Return -1
    Else
      If spList.Count < 2 Then
        Return -1
      End If
      For i As Integer = 0 To spList.Count - 1
        ' ArrayList compares with Equals, so boxed Long values match by value.
        previousIndex = spList.IndexOf(spList(i))  ' get the index its previous occurence
        latestIndex = spList.LastIndexOf(spList(i))

        ' if the two index indentical then go to next
        ' if, however, they are different then break
        If latestIndex <> previousIndex Then
          Exit For
        End If

      Next
      If latestIndex = -1 Then
        Log("Splice points array contains no equivalent values.")
      ElseIf latestIndex < spList.Count - 1 Then
        Log("Element [" + latestIndex.ToString() + "]: " & spList(latestIndex) & " has the same value as its previous splice points.")
        spList.RemoveAt(latestIndex)
      Else
        latestIndex = -1
      End If
      Return latestIndex
    End If
  End Function

  ''' <summary>
  ''' This method shifts the elements in the disire chapters by one element at the start index.
  ''' </summary>
  ''' <param name="startIndex">The valid starting index of the shift operation.</param>
  ''' <remarks></remarks>
  Private Sub ShiftDesiredChapters(ByVal startIndex As Integer)
    Dim temDisChapList As ArrayList
    If Not IsNothing(_desiredChapters) Then
      ' it should contain at least 2 elements to perform the shift operation
      If Not (startIndex < 0 Or startIndex >= _desiredChapters.Length) AndAlso _desiredChapters.Length >= 2 Then
        temDisChapList = New ArrayList(_desiredChapters)
        temDisChapList.RemoveAt(startIndex - 1)
        _desiredChapters = temDisChapList.ToArray(GetType(Boolean))
      End If
    End If
  End Sub
#End Region

End Class
