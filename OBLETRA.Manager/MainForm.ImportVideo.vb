' Imports a set of video chapter files into a library kept in an OLE DB (Access) database and a
' video folder on disk. The one function first checks the files and measures each one's duration.
' It then creates a single CV_Videos record and fills in its fields. For each usable file it
' inserts a CV_VideoChapters row, copies the file under the new chapter's ID and encrypts the
' copy. The database rows must come first because the copied file is named after the chapter ID.
' The function shares form state through importedVideoChapterIDList, Envt, _culture and
' UpdateFileCopyProgress.
Imports System.Data.OleDb
Imports System.IO
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.MediaEditor

Imports ElvaRia.Components

Imports ElvaRia.Components.Utility

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements System.IServiceProvider

#Region "Member Variables"

    ''' <summary>
    ''' Returns True only after the chapter loop has run to its end; each failure path sets
    ''' tcTag.ErrorMsg for the user, writes the detail to the log and returns False. Records
    ''' inserted before a failure stay in the database, because this method deletes nothing from it.
    ''' </summary>
    Private Function ImportVideoIntoLibrary(ByVal tcTag As TCQTag, ByVal fileArray As List(Of String)) As Boolean
        ' Version 4.0.1
        ' ---------------
        ' objective:     To import any AVI video into the video library
        ' return value:  TRUE indicates success; FALSE indicates failure
        Dim totalDuration As TimeSpan = Nothing
        ' Declared outside the Try blocks so that each Catch can write the exact SQL text that
        ' failed into the log.
        Dim updateString As String = Nothing
        ' Holds whichever chapter INSERT or SELECT was built last, so the Catch that handles a
        ' failure can log it.
        Dim chapterCommandString As String = Nothing
        ' One string per file, in the same order as fileArray; the chapter loop reads the duration
        ' back from it by index.
        Dim videoDurationArray As ArrayList
        ' Perform some parameter validation

        If IsNothing(fileArray) Then
            ' Only a Nothing list is stopped here; an empty list gets through and then fails the
            ' file-exists check further down, because no file is found.
            tcTag.ErrorMsg = "Could not find valid video files to import into the Vidora library."
            Return False
        End If

        ' Added for version 3.1.2
        ' -------------------------
        ' read the generated VideoChapterList file to retrieve a list of video chapter titles. The readVideoChapterFile function is 
        ' expected to validate that the number of video chapter titles contained in the VideoChapterList file equals to the number 
        ' of splice points specified in the tcTag. If the two figures are not matched, then the import process must not proceed.
        Dim videoChapterNameArray As ArrayList = GetChapterNames(tcTag)

        ' Added for version 3.1.2
        ' -------------------------
        ' create a array to hold the duration for each respective video chapters
        ' array length should be the same as the number of video chapters
        ' this array should have same chapter order as the the videoChapterNameArray
        videoDurationArray = New ArrayList(fileArray.Count)
        ' Every entry starts as "0"; it stays "0" if the duration can't be measured, and the
        ' chapter loop later skips any file whose entry is still "0".
        For q As Integer = 0 To fileArray.Count - 1
            videoDurationArray.Add("0")
        Next q

        ' Declared outside the Try so that the outer Finally can close it on every exit path,
        ' including the early Returns.
        Dim libraryDatabase As ElvaRia.Components.Packages.Database = Nothing

        Try

            ' Only builds the object; the connection is opened later by OpenDB, before the
            ' category query runs.
            libraryDatabase = New ElvaRia.Components.Packages.Database(Envt.DatabasePath)

            ' Clear the list of dwReserved_ referenced by this import operation
            ' so that these cv_video_chapter records may be removed in case users
            ' cancel the FileCopy operation

            If Not IsNothing(importedVideoChapterIDList) Then
                importedVideoChapterIDList.Clear()
            End If

            If IsNothing(fileArray) Then
                Log("pass-in fileArray refers to a NULL object")
                Return False
            End If


            ' Check if at least one AVI video file exists on the file system
            Dim counter As Integer = 0
            ' Stays False unless at least one listed path exists; a single existing file is enough
            ' for the import to go on.
            Dim isVideoFileExists As Boolean = False

            ' Stops at the first file it finds, since only the presence of one file matters here.
            While counter < fileArray.Count
                If File.Exists(fileArray(counter)) Then
                    isVideoFileExists = True
                    Exit While
                End If
                counter += 1
            End While

            If Not isVideoFileExists Then
                Log("Could not find any video file to import into the Vidora Library")
                tcTag.ErrorMsg = "Could not find any AVI video to import into the Vidora Library"
                Return False
            End If

            Log("Validating video chapter length...")
            Dim holdingVariable As Integer = 0
            counter = 0

            Dim unrecognisedMP4ContentCount As Integer = 0

            ' Measures every file in turn. A failure to measure one file is counted and logged but
            ' does not stop the loop.
            While counter < fileArray.Count
                Try
                    ' The value is treated as whole seconds, as the FromSeconds call below shows;
                    ' for example, chapters of 90 and 45 seconds give a totalDuration of 135
                    ' seconds.
                    holdingVariable = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetVideoFileDuration(GetApplicationSource(), fileArray(counter))
                    Log("duration " & fileArray(counter) & " :" & holdingVariable)
                    videoDurationArray(counter) = holdingVariable.ToString


                    totalDuration = totalDuration.Add(System.TimeSpan.FromSeconds(holdingVariable))

                Catch ex As Exception
                    ' Only exceptions are counted. For example, with 3 files where 1 throws, the
                    ' import goes on and that file is skipped later because its duration stays
                    ' "0".
                    unrecognisedMP4ContentCount += 1
                    Log("duration" & fileArray(counter) & " :" & ex.ToString)
                End Try

                ' Go to the next video file on the list
                counter += 1
            End While
            Log("total duration " & totalDuration.ToString())

            ' The import is abandoned only when not a single file could be measured.
            If unrecognisedMP4ContentCount = fileArray.Count Then
                tcTag.ErrorMsg = "Vidora 24-7 Manager detected that all video chapters contains unrecognised video stream." & vbCrLf & vbCrLf & "Re-select the starting and stopping splice points may resolve this error."
                Return False
            End If

            Log("Video duration is checked. Number of files to copy to the server = " & fileArray.Count)

            Dim dataFolder As String = Envt.DataPath

            'Set Audience Rating
            Dim ratingID As Integer = 0
            ' IndexOf returns -1 when the tag's rating is not in the country's list, which gives
            ' ratingID 0; the first rating in the list gives 1.
            ratingID = Array.IndexOf(_culture.GetRatingsByCountry(_culture.CountryCode), tcTag.Rating) + 1

            ' Step #1
            ' retrieve the parent category permission value
            Dim categoryDataSet As DataSet = New DataSet
            Try
                ' The PermissionValue read here is copied into the video record and into every
                ' chapter row. If no category row exists, Rows(0) throws in those later steps and
                ' the import returns False there.
                Dim selectCommand As String = "SELECT PermissionValue FROM CV_Categories WHERE ID = " & Envt.CVLCatID
                Dim categoryCommand As OleDbCommand = New OleDbCommand(selectCommand)
                Dim oleDbAdapter As OleDbDataAdapter = New OleDbDataAdapter

                ' Opens the connection that the INSERT, SELECT and UPDATE below reuse. It stays
                ' open until the first CloseDB call inside the chapter loop.
                libraryDatabase.OpenDB()

                categoryCommand.Connection = libraryDatabase.DBConnection
                categoryCommand.CommandTimeout = 30
                oleDbAdapter.SelectCommand = categoryCommand
                oleDbAdapter.Fill(categoryDataSet, "Category")

            Catch ex As Exception
                Log("Encountered an exception while executing ACCESS SELECT statement" + vbCrLf + ex.ToString())
                tcTag.ErrorMsg = "Vidora 24-7 Manager encountered a database error whilst importing video into the Vidora Library" + vbCrLf + vbCrLf + ex.Message
                Return False
            End Try


            'Modified for version 4.0.1, Step #2 --> updated INSERT statement to insert UI presented video title for TCQItem
            Dim commandString As String
            Dim AccessCommand As OleDbCommand
            Try

                ' Execute INSERT statement into CV_Videos table
                commandString = "INSERT INTO CV_Videos (CategoryID, VideoTitle, ObjectTypeID) VALUES (" & Envt.CVLCatID & ", '" & tcTag.VideoTitle.Replace("'", "''") & "', 1);"
                AccessCommand = New OleDbCommand(commandString)

                AccessCommand.Connection = libraryDatabase.DBConnection
                AccessCommand.CommandTimeout = 20
                AccessCommand.ExecuteNonQuery()

            Catch ex As Exception
                Log("Encountered an exception in executing a ACCESS INSERT statement" + vbCrLf + commandString + vbCrLf + ex.ToString)
                tcTag.ErrorMsg = "Vidora 24-7 Manager encountered a database error when importing video into the Vidora Library" + vbCrLf + vbCrLf + ex.Message
                Return False
            End Try

            Dim videoID As Integer
            Dim newChapterID As String
            Try
                ' Step #3
                ' Retrieve CV_Videos.ID 
                commandString = "SELECT ID FROM CV_Videos WHERE CategoryID = " & Envt.CVLCatID & " AND VideoTitle = '" & tcTag.VideoTitle.Replace("'", "''") & "' AND ObjectTypeID=1 ORDER BY ID DESC;"

                Dim selectCommand As OleDbCommand = New OleDbCommand(commandString)
                selectCommand.Connection = libraryDatabase.DBConnection
                selectCommand.CommandTimeout = 20

                Dim oleDbAdapter As OleDbDataAdapter = New OleDbDataAdapter
                oleDbAdapter.SelectCommand = selectCommand

                Dim IDDataSet As DataSet = New DataSet
                'Step #4
                oleDbAdapter.Fill(IDDataSet, "ChapterID")


                ' If no row comes back, Rows(0) throws, and the Catch turns this into a database
                ' error and returns False.
                videoID = IDDataSet.Tables("ChapterID").Rows(0).Item("ID")
                Log("Newly inserted CV_Videos record ID = " & videoID)
            Catch ex As Exception
                Log("Encountered an exception in executing a ACCESS SELECT statement" + vbCrLf + commandString + vbCrLf + ex.ToString)
                tcTag.ErrorMsg = "Vidora 24-7 Manager encountered a database error when importing video into the Vidora Library" + vbCrLf + vbCrLf + ex.Message
                Return False
            End Try

            Try

                ' New Date() is midnight on 1/1/0001. Adding StartTimeStamp as ticks (100 ns each)
                ' turns it into a date; for example, 864000000000 ticks gives 1/2/0001.
                Dim start As New Date()
                start = start.Add(System.TimeSpan.FromTicks(tcTag.StartTimeStamp))
                ' LocationRef is a random multiplier from 1 to 10, times 8379, times videoID. A
                ' multiplier of 3 with videoID 12 gives 301644. BroadcastDateTime goes inside Access
                ' # delimiters as month/day/year, the order Access reads there.
                updateString = "UPDATE CV_Videos " & _
                                "SET CoverImageFile     = '', " & _
                                    "Duration           = '" & DurationUtils.ToReadableDuration(totalDuration.TotalSeconds) & "'" & _
                                    ", ProdYear           = '" & tcTag.ProductionYear.Replace("'", "''") & "'" & _
                                    ", Producer           = '', " & _
                                    "ItemCode           = '', " & _
                                    "Distributor        = '', " & _
                                    "Description        = '" & tcTag.Description.Replace("'", "''") & "'" & _
                                    ", GradeLevel         ='', " & _
                                     "[Exists]           = 0, " & _
                                                        "LocationRef        = '" & (CLng(Math.Floor(10 * Rnd()) + 1) * 8379 * videoID) & "', " & _
                                    "Attributes         = 1, " & _
                                    "Protected          = 0, " & _
                                    "PermissionValue    = " & categoryDataSet.Tables(0).Rows(0).Item("PermissionValue") & ", " & _
                                    "AudienceRatingID   = " & ratingID.ToString() & ", " & _
                                    "source             = '" & tcTag.Source.Replace("'", "''") & "' ," & _
                                    "BroadcastDateTime  = #" & start.ToString("d", Globalization.CultureInfo.InvariantCulture) & "# " & _
                                    "WHERE ID =" & videoID & ";"

                ' This fills the video record's descriptive fields. The total duration is the sum
                ' of all measured chapters, including ones that are skipped later.
                AccessCommand = New OleDbCommand(updateString)
                AccessCommand.Connection = libraryDatabase.DBConnection
                AccessCommand.CommandTimeout = 20
                AccessCommand.ExecuteNonQuery()

            Catch ex As Exception
                Log("Encountered an exception in executing a ACCESS UPDATE statement" + vbCrLf + updateString + vbCrLf + ex.ToString)
                tcTag.ErrorMsg = "Vidora 24-7 Manager encountered a database error when importing video into the Vidora Library" + vbCrLf + vbCrLf + ex.Message
                Return False
            End Try

            'Added for version 4.0.
            'Modified for version 4.0.1 -- added a video chapter name 
            Try


                Try

                    ' Added for Progress bar
                    Dim progressBarToPercentage As Integer = 95 ' the percentage at where the FileCopy operation is 100% complete
                    ' The same index is used for fileArray, videoDurationArray and
                    ' videoChapterNameArray, so all three must stay in the same order and be the
                    ' same length.
                    Dim videoScanIndex As Integer = 0
                    ' the progress bar will increment every 25% of the movies that have been copied to the library
                    ' the value is always not greater than 99%
                    ' the progress bar value doesn't relate to the elapsed time - just a progress indication for users.
                    Dim intervalFigure As Integer

                    ' Adding 0.1 keeps count/4 off an exact .5, so banker's rounding never
                    ' applies. For example, 10 files give 2.6, which rounds to 3, and 1 file gives
                    ' 0.35, which rounds to 0, so no progress update is sent.
                    intervalFigure = CInt(Math.Round(fileArray.Count / 4 + 0.1))

                    While videoScanIndex < fileArray.Count

                        ' 2nd increment
                        ' Change the progress status bar at the bottom of the Manager
                        ' indicating the FileCopy operation is currently in progress
                        System.Windows.Forms.Application.DoEvents()

                        Dim currentFile As String = fileArray(videoScanIndex)
                        Dim fileExtension As String = Path.GetExtension(currentFile)

                        ' Added for dwReserved_ Chapter record references
                        ' -----------------------------------------------
                        commandString = "SELECT Max(ChapterNumber) as HighestChapterNumber FROM CV_VideoChapters WHERE VideoID = " & videoID.ToString & ";"
                        ' The chapter number is worked out again for each file from what is
                        ' already stored, so only files that actually get a row use up a number.
                        Dim selectCommand As OleDbCommand = New OleDbCommand(commandString)

                        ' The connection is closed at the end of each imported chapter, so every
                        ' iteration after the first has to reopen it here.
                        If libraryDatabase.DBConnectionState = System.Data.ConnectionState.Closed Then
                            libraryDatabase.OpenDB()
                        End If

                        selectCommand.Connection = libraryDatabase.DBConnection
                        selectCommand.CommandTimeout = 20

                        Dim oleDbAdapter As OleDbDataAdapter = New OleDbDataAdapter

                        oleDbAdapter.SelectCommand = selectCommand

                        ' The chapterID information could be used later when we
                        ' need to identify the chapter that contains the Timeline
                        Dim chapterIDDataSet As DataSet = New DataSet

                        oleDbAdapter.Fill(chapterIDDataSet, "Chapters")

                        Dim chapterIDDataTable As DataTable = chapterIDDataSet.Tables("Chapters")
                        Dim highestChapterNumber As Integer
                        Try
                            ' With no chapters yet, Max returns DBNull, the cast throws and the
                            ' number falls back to 1. If chapters 1 and 2 already exist, the next
                            ' one is 3.
                            highestChapterNumber = CType(chapterIDDataTable.Rows(0).Item(0), Integer) + 1
                        Catch ex As Exception
                            highestChapterNumber = 1
                        End Try
                        chapterIDDataSet.Dispose()
                        oleDbAdapter.Dispose()

                        ' Check if the original AVI file exists
                        If File.Exists(currentFile) Then

                            ' Files still marked "0" (their duration could not be measured) are
                            ' logged and skipped, and they get no row or copy.
                            If CType(videoDurationArray(videoScanIndex), String).Equals("0") = False Then

                                Dim sourceFileInfo As FileInfo = New FileInfo(currentFile)
                                Dim destinationFilePath As String

                                Try
                                    ' ChapterTime stores the measured seconds as text. FileSize is
                                    ' in KB via CInt(Length / 1024), which uses banker's rounding:
                                    ' 1536 bytes gives 2, while 2560 bytes also gives 2.
                                    chapterCommandString = "INSERT INTO CV_VideoChapters" & _
                                                "(VideoID, " & _
                                                "ChapterTitle, " & _
                                                "ChapterNumber, " & _
                                                "ChapterTime, " & _
                                                "FileExtension, " & _
                                                "FileSize, " & _
                                                "PermissionValue, " & _
                                                "SubtitleAvailable) " & _
                                                "VALUES (" & _
                                                videoID & ", " & _
                                                "'" & CType(videoChapterNameArray(videoScanIndex), String).Replace("'", "''") & "', " & _
                                                highestChapterNumber & ", '" & _
                                                videoDurationArray(videoScanIndex) & "', '" & _
                                                fileExtension.Replace("'", "''") & "', " & _
                                                CInt(sourceFileInfo.Length / 1024) & ", " & _
                                                categoryDataSet.Tables(0).Rows(0).Item("PermissionValue") & ", " & _
                                                0 & ");"

                                    ' Any failure here aborts the whole import, and chapters
                                    ' already copied stay in place.
                                    AccessCommand = New OleDbCommand(chapterCommandString)
                                    AccessCommand.Connection = libraryDatabase.DBConnection
                                    AccessCommand.CommandTimeout = 20
                                    AccessCommand.ExecuteNonQuery()

                                Catch ex As Exception
                                    Log("Encountered an exception in executing a ACCESS INSERT statement" + vbCrLf + chapterCommandString + vbCrLf + ex.ToString)
                                    tcTag.ErrorMsg = "Vidora 24-7 Manager encountered a database error when importing video into the Vidora Library" + vbCrLf + vbCrLf + ex.Message
                                    Return False
                                End Try

                                Try
                                    Try
                                        ' Looks up the new row by video and chapter number, the
                                        ' pair just inserted, because the INSERT itself does not
                                        ' return the generated ID.
                                        chapterCommandString = "SELECT ID FROM CV_VideoChapters WHERE VideoID =" & videoID & " AND ChapterNumber = " & highestChapterNumber & ";"
                                        Dim selectCommand2 As OleDbCommand = New OleDbCommand(chapterCommandString)
                                        selectCommand2.Connection = libraryDatabase.DBConnection
                                        selectCommand2.CommandTimeout = 20

                                        Dim oleDbAdapter2 As OleDbDataAdapter = New OleDbDataAdapter()
                                        oleDbAdapter2.SelectCommand = selectCommand2
                                        Dim chapterDataSet As DataSet = New DataSet
                                        oleDbAdapter2.Fill(chapterDataSet, "ChapterID")
                                        Dim chapterDataTable As DataTable = chapterDataSet.Tables("ChapterID")
                                        Dim rowArray As DataRow() = chapterDataTable.Select()
                                        rowArray(0) = chapterDataTable.Rows(0)
                                        ' assign to the newly created CV_VideoChapters.ID PK to a variable
                                        newChapterID = rowArray(0).Item("ID")

                                    Catch ex As Exception
                                        Log("Encountered an exception in executing a ACCESS SELECT statement" + vbCrLf + chapterCommandString + vbCrLf + ex.ToString)
                                        tcTag.ErrorMsg = "Vidora 24-7 Manager encountered a database error when importing video into the Vidora Library" + vbCrLf + vbCrLf + ex.Message
                                        Return False
                                    End Try
                                Finally
                                    ' This Finally closes the connection after every imported
                                    ' chapter, whatever the result; that is why the database check
                                    ' at the top of the loop reopens it.
                                    libraryDatabase.CloseDB()
                                End Try

                                ' The library file is named after the chapter's database ID and
                                ' keeps the source file's extension; for example, ID 57 with
                                ' ".avi" gives 57.avi in Envt.VideoFilePath.
                                destinationFilePath = System.IO.Path.Combine(Envt.VideoFilePath, newChapterID & fileExtension)

                                ' Added for dwReserved_ Chapter record references
                                ' -----------------------------------------------
                                importedVideoChapterIDList.Add(newChapterID)

                                ' Delete the existing destination file if it exists
                                Try
                                    ' The attributes are reset first, because FileInfo.Delete
                                    ' refuses to remove a read-only file.
                                    If File.Exists(destinationFilePath) Then
                                        Dim fileInfo2 As FileInfo = New FileInfo(destinationFilePath)
                                        fileInfo2.Attributes = FileAttributes.Normal
                                        fileInfo2.Delete()
                                    End If

                                Catch ex As Exception
                                    ' A failed delete is only logged, since the File.Copy that
                                    ' follows overwrites the target anyway.
                                    Log("Encountered an exception in deleting existing video file in library server" + vbCrLf + ex.ToString)
                                End Try

                                ' Perform the actual FileCopy operation here
                                Try
                                    ' The copy overwrites any file still present, and its
                                    ' attributes are then reset to Normal so that it doesn't keep
                                    ' flags such as read-only from the source.
                                    File.Copy(currentFile, destinationFilePath, True)
                                    File.SetAttributes(destinationFilePath, FileAttributes.Normal)

                                    'added for progress prior to encryption
                                    'New algorithm used calculates increment studpidly fast.

                                    If intervalFigure > 0 Then

                                        Dim remainder As Integer
                                        ' The remainder is 0 on every intervalFigure-th file; with
                                        ' 10 files and an interval of 3, files 3, 6 and 9 raise
                                        ' the bar from 95 to 96, 97 and 98.
                                        Math.DivRem(videoScanIndex + 1, intervalFigure, remainder)

                                        If remainder = 0 Then
                                            progressBarToPercentage += 1
                                        End If

                                        ' The last file, or any value past 99, sets the bar to 99,
                                        ' so this loop never reports 100.
                                        If videoScanIndex + 1 = fileArray.Count Or progressBarToPercentage > 99 Then
                                            progressBarToPercentage = 99
                                        End If

                                        ' fire off the progress change event
                                        UpdateFileCopyProgress(tcTag, progressBarToPercentage)

                                    End If
                                Catch ex As UnauthorizedAccessException
                                    Log("Vidora 24-7 Manager detected that your current user account does not have permission to write to the Vidora Library Server video folder:" & vbCrLf & vbCrLf & Envt.VideoFilePath + vbCrLf + vbCrLf + "Please ensure that the current user can read and write to this folder and then try again." + vbCrLf + ex.ToString)
                                    tcTag.ErrorMsg = "Vidora 24-7 Manager detected that your current user account does not have permission to write to the Vidora Library Server video folder:" & vbCrLf & vbCrLf & Envt.VideoFilePath + vbCrLf + vbCrLf + "Please ensure that the current user can read and write to this folder and then try again." & vbCrLf + vbCrLf + ex.Message
                                    Return False
                                Catch ex As DirectoryNotFoundException
                                    Log("Vidora 24-7 Manager detected that binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & Envt.VideoFilePath + vbCrLf + vbCrLf + "Please ensure that this folder can be accessed and then try again." + vbCrLf + ex.ToString)
                                    tcTag.ErrorMsg = "Vidora 24-7 Manager detected that binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & Envt.VideoFilePath + vbCrLf + vbCrLf + "Please ensure that this folder can be accessed and then try again." & vbCrLf + vbCrLf + ex.Message
                                    Return False
                                Catch ex As FileNotFoundException
                                    Log("An error has occurred whilst trying to locate the following video file:" & vbCrLf & vbCrLf & ex.FileName + vbCrLf + ex.ToString)
                                    tcTag.ErrorMsg = "An error has occurred whilst trying to locate the following video file:" & vbCrLf & vbCrLf & ex.FileName + vbCrLf + vbCrLf + ex.Message
                                    Return False

                                Catch ex As IOException
                                    ' Only IOExceptions other than the two above reach this
                                    ' clause. DirectoryNotFoundException and FileNotFoundException
                                    ' derive from IOException, so they have to be listed first to
                                    ' get their own messages.
                                    Log("Vidora 24-7 Manager detected an I/O error whilst transferring the compressed video to the Vidora Library Server file system. Error: -1511" + vbCrLf + vbCrLf + "Please try again." + vbCr + vbCr + "For more information please visit the Vidora Support website" + vbCrLf + ex.ToString)
                                    tcTag.ErrorMsg = "Vidora 24-7 Manager detected an I/O error whilst transferring the compressed video to the Vidora Library Server file system. Error: -1511" & vbCrLf & vbCrLf & "Please try again." + vbCr + vbCr + "For more information please visit the Vidora Support website" + vbCrLf + vbCrLf + ex.Message
                                    Return False
                                Catch ex As Exception
                                    Log("Vidora 24-7 Manager detected an error whilst copying the video chapter to your file system. Error: -1511" & vbCr & vbCr & "Please restart " & MyBase.Text & " and try again." & vbCr & vbCr & "For more information please visit the Vidora Support website" + vbCrLf + ex.ToString)
                                    tcTag.ErrorMsg = "Vidora 24-7 Manager detected an error whilst copying the video chapter to your file system. Error: -1511" & vbCr & vbCr & "Please restart " & MyBase.Text & " and try again." & vbCr & vbCr & "For more information please visit the Vidora Support website" + vbCrLf + vbCrLf + ex.Message
                                    Return False
                                End Try

                                ' Added: August 09, 2005
                                ' Encrypt the video file in the Library in order to prevent DRM bypass
                                Try
                                    ' Encryption runs on the library copy, after the copy step. If
                                    ' it fails, the import returns False, and the copied file and
                                    ' its chapter row remain.
                                    Dim videoEncryptor As Encryption = New Encryption
                                    videoEncryptor.EncryptFile(destinationFilePath)
                                Catch ex As Exception
                                    Log("Encountered an exception while encrypting video file" + vbCrLf + ex.ToString)
                                    tcTag.ErrorMsg = "Vidora 24-7 Manager detected an error whilst encrypting the video chapter." + vbCrLf + vbCrLf + ex.Message
                                    Return False
                                End Try
                            Else
                                ' The file is still counted as scanned, so the loop moves on to
                                ' the next one.
                                Log("Video file: " & currentFile & " contains invalid video duration.")
                            End If
                        Else
                            Log("Could not locate video file: " & currentFile)
                        End If

                        ' Go to the next file item
                        videoScanIndex += 1
                        ' Lets the form process messages again once each file is finished, before
                        ' the loop condition is checked.
                        System.Windows.Forms.Application.DoEvents()
                    End While
                Catch ex As Exception
                    ' Catches anything the inner handlers don't, for example an index past the end
                    ' of videoChapterNameArray if it holds fewer entries than fileArray.
                    Log("Encountered an exception while importing video into library (importing video chapters)." + vbCrLf + ex.ToString)
                    tcTag.ErrorMsg = "Vidora 24-7 Manager encountered an error whilst importing video chapters into the Vidora library" + vbCrLf + vbCrLf + ex.Message
                    Return False
                End Try
            Finally
                Try
                    ' This Finally deletes the source files whether the chapter loop finished or
                    ' returned False. Returns made before this stage, up to and including the
                    ' UPDATE, leave the source files in place.
                    Dim fileIndex As Object = 0
                    While fileIndex < fileArray.Count
                        If File.Exists(fileArray(fileIndex)) Then
                            Dim tempFileInfo As FileInfo = New FileInfo(fileArray(fileIndex))
                            ' The read-only flag is cleared first so that Delete can remove the
                            ' file.
                            tempFileInfo.Attributes = FileAttributes.Normal
                            tempFileInfo.Delete()
                        End If
                        fileIndex += 1
                    End While

                Catch ex As Exception
                    ' A failed cleanup is only logged, and the import's result does not change.
                    Log("Encountered an exception when deleting temporary video files." + vbCrLf + ex.ToString)
                End Try
            End Try


            ' Reached only when no step above has returned False.
            Return True

        Catch ex As Exception
            ' Catches failures outside the inner Try blocks, such as a problem building the
            ' database object.
            Log("Encountered an exception in ImportVideoIntoLibrary" + vbCrLf + ex.ToString)
            tcTag.ErrorMsg = "Vidora 24-7 Manager encountered an unexpected error whilst importing video into the Vidora library" + vbCrLf + vbCrLf + ex.Message
            Return False
        Finally
            ' Make sure that the database is closed and disposed of
            If Not IsNothing(libraryDatabase) Then
                ' Runs on every exit path, including Returns from inside the nested blocks, even
                ' when the chapter loop has already closed the connection.
                libraryDatabase.CloseDB()
                libraryDatabase = Nothing
            End If
        End Try
    End Function 'ImportVideoIntoLibrary
#End Region

End Class
