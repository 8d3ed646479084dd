' Imports subtitle files into the library and supplies the form's helpers for the transcoding
' queue, the failure log, show finder windows and chapter XML. The import matches each subtitle
' file to the chapter ID at the same index in the form's importedVideoChapterIDList. It copies
' each file into the subtitle folder, sets that chapter's SubtitleAvailable flag in the database
' and then deletes the temporary sources. The queue helpers share convertQueueList and
' transcodeForAShowThread. A polling loop runs until isExit is set and starts a new transcode
' whenever queued work has no live thread. Show finders opened here free the foot pedal through
' OnShowFinderClosed when they close.
Imports ElvaRia.EditQueue
Imports ElvaRia.DVRConfiguration
Imports System.IO
Imports System.Threading
Imports System.Diagnostics
Imports System.Xml
Imports OBLETRA.Manager.Upload
Imports System.Collections.Generic
Imports ElvaRia.GlobalTranscodingQueue
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Components.DVRUtility.DVRDeviceConfiguration
Imports XPTable.Models
Imports CaptureAndConvert.Utilities


Partial Public Class MainForm
    Inherits Form
    Implements IServiceProvider

#Region " Member Variables "


#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns True only when every file in fileArray was copied and its chapter flagged. Most
    ''' failure paths describe the problem in tcTag.ErrorMsg for the caller, but the null-array and
    ''' chapter-ID checks only write to the log.
    ''' </summary>
    Private Function ImportSubtitleIntoLibrary(ByVal tcTag As TCQTag, ByVal fileArray As ArrayList) As Boolean
        ' Declared outside the Try so the outer Finally can close the connection whichever path
        ' leaves the method.
        Dim dBase As ElvaRia.Components.Packages.Database = Nothing
        Try
            dBase = New ElvaRia.Components.Packages.Database(Envt.DatabasePath)

            ' A null array returns False after logging, without setting tcTag.ErrorMsg.
            If IsNothing(fileArray) Then
                Log("pass-in fileArray refers to a NULL object")
                Return False
            End If

            Dim m As Integer = 0
            Dim anySrtFileFound As Boolean = False
            ' This pre-scan only needs one existing file to go on; files still missing later are
            ' logged and skipped in the main loop.
            While m < fileArray.Count
                Log("srt file for importation: " & fileArray.Item(m))
                Dim fileName As String = CType(fileArray.Item(m), String)
                If IO.File.Exists(fileName) Then
                    anySrtFileFound = True
                End If
                m += 1
            End While

            If anySrtFileFound = False Then
                Log("Could not find any srt file to import into the Vidora Library")
                tcTag.ErrorMsg = "Vidora 24-7 Manager could not find any subtitle file to import into the Vidora Library." & ControlChars.NewLine _
                            & ControlChars.NewLine & "Selected chapters contain no subtitle."
                Return False
            End If

            ' The chapter IDs must already be filled by the video import, one per subtitle file
            ' and in the same order, because index i of fileArray is paired with index i of this
            ' list.
            If importedVideoChapterIDList.Count = 0 Then
                Log("Imported video chapter id list contains no data, stop importing subtitle file.")
                Return False
            End If

            ' With three subtitle files but only two chapter IDs, nothing is copied and False is
            ' returned, so no file can be paired with the wrong chapter.
            If importedVideoChapterIDList.Count <> fileArray.Count Then
                Log("Number of imported video chapter id [" & importedVideoChapterIDList.Count & "] is not equal to number of subtitle file to import [ " & fileArray.Count & "].")
                Return False
            End If

            Log("Number of srt files for importation: " & fileArray.Count)
            Dim isImportCompleted As Boolean = False
            Dim ds As DataSet = New DataSet()

            Try

                ' OleDb binds parameters by position to each "?" placeholder, so the "@ID" name is
                ' only a label.
                Dim selectStmt As String = "SELECT PermissionValue FROM CV_Categories WHERE ID = ?"
                Dim cmdSelect As New OleDb.OleDbCommand(selectStmt)
                cmdSelect.Parameters.AddWithValue("@ID", CInt(Envt.CVLCatID))
                ' The connection opened here stays open into the loop, so the first chapter update
                ' reuses it instead of reopening.
                dBase.OpenDB()
                cmdSelect.Connection = dBase.DBConnection
                cmdSelect.CommandTimeout = 30
                Dim oleAdapter As New OleDb.OleDbDataAdapter()
                oleAdapter.SelectCommand = cmdSelect
                oleAdapter.Fill(ds, "Category")

            Catch ex As Exception
                ' This return happens before the Try that owns the cleanup Finally, so the
                ' temporary subtitle files are left in place on this path.
                Log("Encountered an exception while executing ACCESS SELECT statement" & ControlChars.NewLine & ex.ToString)
                tcTag.ErrorMsg = "Vidora 24-7 Manager encountered a database error whilst importing video into the Vidora Library" & ControlChars.NewLine & ControlChars.NewLine & ex.Message
                Return False
            End Try


            Try
                Dim i As Integer = 0
                Dim j As Integer = CInt(Math.Round(fileArray.Count / 4 + 0.1))
                ' Counts only successful copies. It is compared with fileArray.Count at the end to
                ' decide whether the import is complete.
                Dim importedCount As Int16 = 0
                While i < fileArray.Count
                    ' Lets pending window messages be processed between files, and again at the
                    ' end of each pass.
                    Application.DoEvents()

                    Dim sourcePath As String = CType(fileArray.Item(i), String)
                    Dim fileExt As String = Path.GetExtension(sourcePath)
                    Dim agreeCopy As Boolean = False

                    LnLog("Importing srt file: " & sourcePath & "...")

                    ' Check the existence of the <Show Title>.srt
                    If IO.File.Exists(sourcePath) Then

                        ' check the file size, make sure that it contains data.
                        Dim theFileInfo As FileInfo
                        theFileInfo = New FileInfo(sourcePath)

                        ' A zero-length file is deleted at once and never copied, so it counts
                        ' against completion later.
                        If theFileInfo.Length > 0 Then
                            agreeCopy = True
                            Log("Subtitle file " & sourcePath & " contains subtitle.")
                        Else
                            Log("Subtitle file " & sourcePath & " contains no subtitle (zero sized length).")
                            ' The read-only attribute is cleared first because deleting a
                            ' read-only file throws.
                            theFileInfo.Attributes = FileAttributes.Normal
                            theFileInfo.Delete()
                        End If

                        If agreeCopy = True Then

                            ' update chapter db table, set subtitleavailable true.
                            Dim chapterID As String = CType(importedVideoChapterIDList.Item(i), String)

                            'move file into library server
                            Dim dstPath As String = Path.Combine(Envt.SubtitlePath, chapterID & fileExt)

                            ' delete existing file.
                            Try
                                ' The destination is named after the chapter ID plus the source
                                ' extension. For example, chapter "57" with "show.srt" becomes
                                ' "57.srt" under Envt.SubtitlePath. A failed delete is only
                                ' logged, because the copy below overwrites anyway.
                                If IO.File.Exists(dstPath) Then
                                    Dim oldFileInfo As New FileInfo(dstPath)
                                    oldFileInfo.Attributes = FileAttributes.Normal
                                    oldFileInfo.Delete()
                                End If
                            Catch ex As Exception
                                Log("Encountered an exception in deleting existing srt file in library server" & ControlChars.NewLine & ex.ToString)
                            End Try

                            Try
                                If agreeCopy Then
                                    ' Overwrite is on, and the copy's attributes are reset to
                                    ' Normal so a later import can replace or delete it.
                                    IO.File.Copy(sourcePath, dstPath, True)
                                    IO.File.SetAttributes(dstPath, FileAttributes.Normal)
                                    importedCount = CType(importedCount + 1, Int16)
                                    Log(sourcePath & " is imported successfully")
                                End If


                            Catch ex As System.UnauthorizedAccessException
                                ' Each copy failure records a message and returns False. Earlier
                                ' chapters stay copied and flagged, and the cleanup Finally still
                                ' deletes every source file.
                                Log("Vidora 24-7 Manager detected that your current user account does not have permission to write to the Vidora Library Server video folder:" & ControlChars.NewLine _
                                    & ControlChars.NewLine & Envt.SubtitlePath & ControlChars.NewLine & _
                                    ControlChars.NewLine & "Please ensure that the current user can read and write to this folder and then try again." & ControlChars.NewLine _
                                    & ex.ToString)
                                tcTag.ErrorMsg = "Vidora 24-7 Manager detected that your current user account does not have permission to write to the Vidora Library Server video folder:" & ControlChars.NewLine _
                            & ControlChars.NewLine & Envt.SubtitlePath & ControlChars.NewLine & _
                            ControlChars.NewLine & "Please ensure that the current user can read and write to this folder and then try again." & ControlChars.NewLine _
                            & ControlChars.NewLine & ex.Message
                                Return False

                            Catch ex As System.IO.DirectoryNotFoundException
                                Log("Vidora 24-7 Manager detected that binary data directory could not be located at the following path:" & ControlChars.NewLine _
                                    & ControlChars.NewLine & Envt.SubtitlePath & ControlChars.NewLine & ControlChars.NewLine & "Please ensure that this folder can be accessed and then try again." & ControlChars.NewLine & ex.ToString)
                                tcTag.ErrorMsg = "Vidora 24-7 Manager detected that binary data directory could not be located at the following path:" & ControlChars.NewLine _
                                    & ControlChars.NewLine & Envt.SubtitlePath & ControlChars.NewLine & ControlChars.NewLine & "Please ensure that this folder can be accessed and then try again." & ControlChars.NewLine & ControlChars.NewLine & ex.Message
                                Return False

                            Catch ex As System.IO.FileNotFoundException
                                Log("An error has occurred whilst trying to locate the following subtitle file:" & ControlChars.NewLine & ControlChars.NewLine & ex.FileName & ControlChars.NewLine & ex.ToString)
                                tcTag.ErrorMsg = "An error has occurred whilst trying to locate the following subtitle file:" & ControlChars.NewLine & ControlChars.NewLine & ex.FileName & ControlChars.NewLine & ControlChars.NewLine & ex.Message
                                Return False

                            Catch ex As System.IO.IOException
                                Log("Vidora 24-7 Manager detected an I/O error whilst transferring the subtitle file to the Vidora Library Server file system. Error: -1511" & ControlChars.NewLine & ControlChars.NewLine & "Please try again." & ControlChars.Cr _
                                    & ControlChars.Cr & "For more information please visit the Vidora Support website" & ControlChars.NewLine & ex.ToString)
                                tcTag.ErrorMsg = "Vidora 24-7 Manager detected an I/O error whilst transferring the subtitle file to the Vidora Library Server file system. Error: -1511" & ControlChars.NewLine & ControlChars.NewLine & "Please try again." & ControlChars.Cr _
                                    & ControlChars.Cr & "For more information please visit the Vidora Support website" & ControlChars.NewLine & ControlChars.NewLine & ex.Message
                                Return False

                            Catch ex As Exception
                                Log("Vidora 24-7 Manager detected an error whilst copying the subtitle file to your file system. Error: -1511" & ControlChars.Cr _
                                    & ControlChars.Cr & "Please restart " & Text & " and try again." & ControlChars.Cr & ControlChars.Cr & "For more information please visit the Vidora Support website" & ControlChars.NewLine & ex.ToString)
                                tcTag.ErrorMsg = "Vidora 24-7 Manager detected an error whilst copying the subtitle file to your file system. Error: -1511" & ControlChars.Cr _
                                    & ControlChars.Cr & "Please restart " & Text & " and try again." & ControlChars.Cr & ControlChars.Cr & "For more information please visit the Vidora Support website" & ControlChars.NewLine & ControlChars.NewLine & ex.Message
                                Return False
                            End Try

                            ' This runs after the copy above, so a copy failure that returns
                            ' False leaves this chapter unflagged.
                            Dim updateStmt As String = "UPDATE CV_VideoChapters SET SubtitleAvailable = " & 1 & " WHERE ID = ?;"

                            Dim cmdUpdateChapter As New OleDb.OleDbCommand(updateStmt)
                            ' CInt throws when the chapter ID is not numeric. The outer catch of
                            ' this block then reports it as an import error.
                            cmdUpdateChapter.Parameters.AddWithValue("@ID", CInt(chapterID))

                            ' Needed because CloseDB runs after every update, so every chapter
                            ' after the first finds the connection closed.
                            If dBase.DBConnectionState = ConnectionState.Closed Then
                                dBase.OpenDB()
                            End If

                            cmdUpdateChapter.Connection = dBase.DBConnection

                            cmdUpdateChapter.CommandTimeout = 20
                            cmdUpdateChapter.ExecuteNonQuery()

                            ' The connection is closed after each chapter's update rather than
                            ' once after the loop.
                            dBase.CloseDB()
                        End If

                    Else
                        ' A missing file is only logged here; it is caught by the completion count
                        ' below.
                        Log("Could not find srt file: " & sourcePath & ".")
                    End If

                    i += 1
                    Application.DoEvents()
                End While

                ' For example, with four files where one was empty, importedCount is 3 and not 4.
                ' The three good chapters are still copied and flagged, but the message below is
                ' set and False is returned.
                If importedCount = fileArray.Count Then
                    isImportCompleted = True
                Else
                    tcTag.ErrorMsg = "Vidora 24-7 Manager detected that some chapters do not have subtitle file." & ControlChars.NewLine & ControlChars.NewLine & _
                            "Possible reasons may include:" & ControlChars.NewLine & ControlChars.NewLine & _
                            " - Those chapters may contain no subtitle (e.g. commercial ads.)" & ControlChars.NewLine & _
                            " - Encountered errors during the stage of decoding subtitle in real-time." & ControlChars.NewLine & ControlChars.NewLine & _
                            CStr(importedCount) & " out of " & fileArray.Count & " subtitle files are imported."
                End If

                Log("Number of imported srt file: " & importedCount)

            Catch ex As Exception
                Log("Encountered an exception while importing subtitle file into library." & ControlChars.NewLine & ex.ToString)
                tcTag.ErrorMsg = "Vidora 24-7 Manager encountered an error whilst importing subtitle file into the Vidora library" & ControlChars.NewLine & ex.Message
                Return False

            Finally
                'delete temp file.
                Try
                    ' This Finally runs on every exit from the Try above, including the
                    ' copy-failure returns. It removes all source files, including ones that were
                    ' just copied successfully.
                    For i As Object = 0 To fileArray.Count - 1
                        Dim sourcePath As String = CType(fileArray.Item(i), String)
                        If IO.File.Exists(sourcePath) Then
                            Dim oldFileInfo As New FileInfo(sourcePath)
                            oldFileInfo.Attributes = FileAttributes.Normal
                            oldFileInfo.Delete()
                        End If
                    Next

                Catch ex As Exception
                    ' A cleanup failure is only logged and does not change the result already
                    ' decided above.
                    Log("Encountered an exception when deleting temporary srt files." & ControlChars.NewLine & ex.ToString)
                    ' Continue with success.
                End Try
            End Try


            Return isImportCompleted

        Catch ex As Exception
            ' Catches anything outside the inner blocks, such as failing to build the Database
            ' object.
            Log("Encountered an exception in ImportSubtitleIntoLibrary" & ControlChars.NewLine & ex.ToString)
            tcTag.ErrorMsg = "Vidora 24-7 Manager encountered an unexpected error whilst importing subtitle files into the Vidora library" & ControlChars.NewLine & ex.Message
            Return False

        Finally
            ' Closes the connection on every exit path; the loop may already have closed it.
            If Not IsNothing(dBase) Then
                dBase.CloseDB()
                dBase = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Compares id case-insensitively with the first attribute of each node in the list and returns
    ''' True on the first match. Nodes whose first attribute is empty are skipped.
    ''' </summary>
    Private Function IsEditInfoDownloaded(ByVal id As String, ByVal pXmlNodeList As XmlNodeList) As Boolean
        Try
            Dim nodeEnum As IEnumerator = pXmlNodeList.GetEnumerator()
            Do While nodeEnum.MoveNext
                With CType(nodeEnum.Current, XmlNode)
                    Dim attrColl As XmlAttributeCollection = .Attributes
                    ' A node without attributes makes ItemOf(0) yield Nothing, so reading Value
                    ' throws. That exception is caught below.
                    If Not attrColl.ItemOf(0).Value.Equals(String.Empty) Then
                        If id.ToUpper.Equals(attrColl.ItemOf(0).Value.ToUpper) Then
                            Return True
                        End If
                    End If
                End With
            Loop
            Return False

        Catch ex As Exception
            ' After the exception is logged, the function ends without a Return statement, so the
            ' caller gets the Boolean default False.
            Log("Encountered an exception in IsEditInfoDownloaded" & ControlChars.NewLine & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any EQTag in the list has exactly this file name, using a case-sensitive
    ''' comparison. An exception, such as a null list, is logged and yields False.
    ''' </summary>
    Private Function IsRecordedVideoInEditQueue(ByVal fileName As String, ByVal fileNameLVIs As List(Of EQTag)) As Boolean
        Try
            Return Not IsNothing(fileNameLVIs.Find( _
            Function(eqTag As EQTag)
                Return eqTag.FileName = fileName
            End Function))

        Catch ex As Exception
            Log("Encountered an exception in IsRecordedVideoInEditQueue" & ControlChars.NewLine & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Five statuses count as running: Transcoding, Importing, Queued, Chapterising and
    ''' RippingSubtitle. Any other status is treated as idle or finished.
    ''' </summary>
    Private Function IsRunningStatus(ByVal status As VideoEditingStatus)
        Return status = VideoEditingStatus.Transcoding OrElse status = VideoEditingStatus.Importing _
        OrElse status = VideoEditingStatus.Queued OrElse status = VideoEditingStatus.Chapterising _
        OrElse status = VideoEditingStatus.RippingSubtitle
    End Function

    ''' <summary>
    ''' Reports whether the queue holds a running entry for the same file as vdoTag. The check is a
    ''' case-sensitive comparison of EqTag.FileName.
    ''' </summary>
    Private Function IsVideoInTranscoding(ByVal vdoTag As EQTag) As Boolean
        Dim result As Boolean = False
        Try
            ' Holds the list's SyncRoot for the whole scan, so code that locks the same object
            ' cannot change the list mid-enumeration. Returning from inside the lock still
            ' releases it.
            SyncLock convertQueueList.SyncRoot
                Dim rowEnumerator As IEnumerator = convertQueueList.GetEnumerator
                Do While rowEnumerator.MoveNext
                    Dim currRow As Row = CType(rowEnumerator.Current, Row)
                    Dim thisTag As TCQTag = CType(currRow.Tag, TCQTag)
                    If IsRunningStatus(thisTag.VideoEditStatus) Then
                        ' Every row with a running status is compared. If no running row matches,
                        ' the result stays False.
                        If thisTag.EqTag.FileName.Equals(vdoTag.FileName) Then Return True
                    End If
                Loop
            End SyncLock

        Catch ex As Exception
            Log("Encountered an exception in IsVideoBeingTranscoded" & ControlChars.NewLine & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends a block of diagnostics about a failed transcode to the DAMAGED_FILE_LOG file. The
    ''' log records the tag's identity, timings, edit status, splice points and chapter choices.
    ''' </summary>
    Private Sub LogVideoTranscodeException(ByVal obj As TCQTag)
        If IsNothing(obj) Then
            Log("LogVideoTranscodeException: pass-in parameter obj refers to nothing")
            Return
        End If

        Dim fs As IO.FileStream = Nothing
        Dim sw As IO.StreamWriter = Nothing
        Dim spliter() As Char = {" "c, "|"c}

        Try
            Dim cnvStopTime As DateTime = DateTime.Now
            ' The elapsed time is measured from the form's cnvStartTime field, which must already
            ' hold the start of this transcode.
            Dim elapsedDuration As TimeSpan = New TimeSpan(cnvStopTime.Ticks - cnvStartTime.Ticks)

            ' Append mode creates the file if it is missing and otherwise adds to its end.
            fs = New IO.FileStream(DAMAGED_FILE_LOG, FileMode.Append, FileAccess.Write)
            sw = New StreamWriter(fs)

            sw.WriteLine(ControlChars.NewLine & ControlChars.NewLine & "Log started at: " & Now.ToString & ControlChars.NewLine)
            sw.WriteLine("State: " & obj.EqTag.OBLETRA.LastConfigObj.State)
            sw.WriteLine("Show ID: " & obj.ID)
            sw.WriteLine("Channel Name: " & obj.Source)
            sw.WriteLine("Show Title: " & obj.VideoTitle)
            sw.WriteLine("Show Submitter: " & obj.Customer)
            sw.WriteLine("Transcoding Started at: " & cnvStartTime.ToString)
            sw.WriteLine("Transcoding Stoped at: " & cnvStopTime.ToString)
            sw.WriteLine("Transcoding Elapsed Duration: " & elapsedDuration.ToString & " [" & elapsedDuration.ToString & "]")
            sw.WriteLine("Edit Status: " & GetVideoStatusStr(obj.VideoEditStatus))

            sw.Write("Splice Point List: ")
            Dim spLine As String = ""
            ' Each value is followed by " | ", and TrimEnd then strips trailing spaces and pipes.
            ' For example, points 100 and 200 give "100 | 200 | ", which becomes "100 | 200".
            If obj.SplicePointList.Count > 1 Then
                For Each numerator As Int64 In obj.SplicePointList
                    Try
                        spLine = spLine & numerator.ToString & " | "
                    Catch ex As Exception

                    End Try
                Next
                spLine = spLine.TrimEnd(spliter)
                sw.WriteLine(spLine)
            End If

            sw.Write("Desired Chapter List: ")
            Dim dcLine As String = ""
            ' This list is written the same way, for example True, False becomes "True | False".
            For Each bool As Boolean In obj.DesiredChapterList
                dcLine = dcLine & bool.ToString & " | "
            Next
            dcLine = dcLine.TrimEnd(spliter)
            sw.WriteLine(dcLine)

            sw.WriteLine()
            sw.Flush()

        Catch ex As Exception
            Log("Encountered an exception in LogVideoTranscodeException" & ControlChars.NewLine & ex.ToString)

        Finally
            ' The writer is closed before the stream it wraps; both are checked for Nothing in
            ' case construction failed.
            If Not IsNothing(sw) Then
                sw.Close()
            End If
            If Not IsNothing(fs) Then
                fs.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Polls every two seconds until isExit is set. It starts a new transcode thread when the queue
    ''' has entries and no usable thread exists.
    ''' </summary>
    Private Sub MonitorGlobalTCQueueForShows()
        Try
            Do While Not isExit
                Thread.Sleep(2000)
                Application.DoEvents()
                If Not IsNothing(convertQueueList) Then
                    ' An empty queue skips straight to the next wait, so no thread is started.
                    If convertQueueList.Count = 0 Then Continue Do

                    ' This branch covers the first start, when no transcode thread has been
                    ' created yet.
                    If (convertQueueList.Count > 0 And IsNothing(transcodeForAShowThread)) Then
                        LnLog("24-7 Manager started up and detected that there are " & convertQueueList.Count & " queued videos. Start a new conversion thread.")
                        StartANewVideoTranscode()
                    ElseIf (convertQueueList.Count > 0 And (transcodeForAShowThread.ThreadState And (System.Threading.ThreadState.Aborted Or System.Threading.ThreadState.Stopped)) <> 0) Then
                        LnLog("24-7 Manager detected that there are " & convertQueueList.Count & " videos in the queue. Start a new conversion thread.")
                        StartANewVideoTranscode()
                    End If
                End If
            Loop

        Catch ex As Exception
            Log("Encountered an exception in MonitorGlobalTCQueueForShows" & ControlChars.NewLine & ex.ToString)
        Finally
            Log("MonitorGlobalTCQueueForShows thread completed its job and ready to exit.")

        End Try
    End Sub

    ''' <summary>
    ''' Opens a show finder, built from tcTag for a re-edit or from eTag and the sub-channel
    ''' otherwise. It returns the finder, or Nothing when the window limit is hit or an error
    ''' occurs.
    ''' </summary>
    Private Function OpenShowFinder(ByVal reEditShow As Boolean, ByVal tcTag As TCQTag, ByVal eTag As EQTag, ByVal subChannelName As String, Optional ByVal showDiglog As Boolean = False) As ShowFinder
        Dim sf As ShowFinder = Nothing
        Try
            ' Only modeless finders count against the limit; a dialog request bypasses the check.
            If Not showDiglog AndAlso IsTooManyShowFindersOpened() Then
                MsgBox(String.Format("Maximum number of Show Finders that the {0} can open is {1}. Please close one Live Preview or Show Finder and try again.", "Vidora 24-7 Manager", GetNumberOfShowFindersOpened.ToString), MsgBoxStyle.SystemModal Or MsgBoxStyle.Information, Text)
                Return Nothing
            End If

            If reEditShow Then
                sf = New ShowFinder(Me, tcTag)
                sf.LogWriter = tcTag.EqTag.OBLETRA.LogWriter
                ' A stop timestamp of 0 marks the source as still recording.
                sf.IsRecording = CType(IIf(tcTag.StopTimeStamp = 0, True, False), Boolean)
            Else
                sf = New ShowFinder(Me, eTag, subChannelName)
                sf.LogWriter = eTag.OBLETRA.LogWriter
                sf.IsRecording = CType(IIf(eTag.StopTimeStamp = 0, True, False), Boolean)
            End If

            ' The handler is attached before showing, so closing the finder always reaches
            ' OnShowFinderClosed and deregisters the foot pedal.
            AddHandler sf.ShowFinderClosed, AddressOf OnShowFinderClosed

            If showDiglog Then
                ' ShowDialog blocks until the finder closes, so in dialog mode the returned finder
                ' is already closed.
                sf.ShowDialog()
            Else
                sf.Show(Me)
            End If
            Return sf

        Catch ex As Exception
            ' A partly built finder is disposed and Nothing is returned. The exception is
            ' logged.
            Log("Encountered an exception in OpenShowFinder" & ControlChars.NewLine & ex.ToString)
            If Not IsNothing(sf) Then sf.Dispose()
            Return Nothing
        End Try
    End Function

    Private Sub OnSSPlayerClosed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Passes sender to OpenShowFinderAfterClosingSSPlayer through
            ' ThreadFactory.QueueUserWorkItem instead of calling it inline. Only a failure to
            ' queue the work is caught here.
            ThreadFactory.QueueUserWorkItem(Sub() OpenShowFinderAfterClosingSSPlayer(sender))
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub OnShowFinderClosed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            DeRegisterFootPedal()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Splits chaptersString with ConvertChapter.StringToChapters and appends one "chapters"
    ''' element under editElement. It holds one "chapter" child per caption, each marked
    ''' customNamed="True". A null or empty string adds nothing.
    ''' </summary>
    Private Sub AddChaptersXmlElement(ByRef xmlDoc As XmlDocument, ByVal editElement As XmlElement, ByRef chaptersString As String)
        If Not (chaptersString Is Nothing Or chaptersString = "") Then
            Dim stringArray As String() = Nothing
            stringArray = ConvertChapter.StringToChapters(chaptersString)
            Dim chaptersElement As XmlElement = xmlDoc.CreateElement("chapters")

            ' Captions keep the order StringToChapters returns them in, so chapter order in the
            ' XML follows the source string.
            For i As Int32 = 0 To stringArray.Length - 1
                Dim chapterElement As XmlElement = xmlDoc.CreateElement("chapter")
                chapterElement.SetAttribute("caption", stringArray(i))
                chapterElement.SetAttribute("customNamed", "True")
                chaptersElement.AppendChild(chapterElement)
            Next i
            editElement.AppendChild(chaptersElement)
        End If
    End Sub

#End Region

End Class
