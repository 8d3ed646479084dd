' Imports a video made of several source files into a database-backed library. Each pass of
' ImportVideo's retry loop has two phases. The first measures the total duration, inserts one
' CV_Videos row and fills in its details. The second, for each file, inserts a CV_VideoChapters
' row, copies the file to the library's Files folder under the chapter ID, passes the copy to
' Encryption.EncryptFile, and deletes the source. The broadcast date comes from an XML .edit log
' beside the source file. Two locals, videoCreated and nextChapter, carry progress from one pass
' to the next so a retry can resume.
Imports System.Xml
Imports ElvaRia.Upload.Components
Imports System.IO
Imports System.Data.OleDb
Imports System.Data

Public Class SplitObjectForMultipleCaptureDevices
    Private title As String
    ''' <summary>
    ''' Used only to locate the .edit log beside it; this path is never copied or imported.
    ''' </summary>
    Private filename As String
    ''' <summary>
    ''' One source path per chapter, imported in array order; each is deleted after its copy is
    ''' stored.
    ''' </summary>
    Private fileNames() As String
    Private categoryID As Integer
    Private itemID As String
    ''' <summary>
    ''' Joined directly in front of "Files\", so it needs a trailing separator.
    ''' </summary>
    Private dataPath As String
    Private databasePath As String
    Private videoSource As String
    ''' <summary>
    ''' When not Nothing, indexed with the same index as fileNames, so it needs at least as many
    ''' entries.
    ''' </summary>
    Private chapterNames() As String

    Sub New(ByVal inputTitle As String, ByVal catID As Integer, ByVal dataPath As String, ByVal databasePath As String, ByVal sourceFile As String, ByVal fileNames() As String, ByVal chapterNames As String(), ByVal videoSource As String)
        filename = sourceFile
        title = inputTitle
        categoryID = catID
        itemID = itemID
        Me.dataPath = dataPath
        Me.databasePath = databasePath
        Me.fileNames = fileNames
        Me.chapterNames = chapterNames
        Me.videoSource = videoSource
    End Sub

    ''' <summary>
    ''' Performs the same .edit lookup as ImportVideo but returns a DateTime. Returning Nothing
    ''' yields DateTime's default value when there is no log, no node, or the node is empty.
    ''' Date.Parse throws on text it cannot read.
    ''' </summary>
    Private Function getBroadcastDate() As DateTime
        Dim configFileName As String = System.IO.Path.ChangeExtension(filename, "edit")

        Dim configFileInfo = New System.IO.FileInfo(configFileName)

        If configFileInfo.Name.StartsWith("DVR_") Then
            ' For example, "C:\Rec\DVR_News.mpg" becomes "C:\Rec\DVR_News.edit" and then
            ' "C:\Rec/News.edit", so the log is looked up under the name without the prefix.
            configFileName = configFileInfo.Directory.FullName & "/" & configFileInfo.Name.Substring(4)
            configFileInfo = New System.IO.FileInfo(configFileName)
        End If

        If configFileInfo.Exists Then
            Dim log = New Xml.XmlDocument
            log.Load(configFileName)
            Dim node As XmlNode = log.SelectSingleNode("/VideoRecorderLog/EditQueue/BroadcastDate")

            If node IsNot Nothing Then
                If node.InnerText <> String.Empty Then
                    Return Date.Parse(node.InnerText)
                End If
            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Repeats the import until it completes or the user declines to retry. videoId receives
    ''' the new CV_Videos ID. Duration and copy failures return False at once, with no retry prompt.
    ''' Once the loop ends the result is False if the user answered No.
    ''' </summary>
    Public Function ImportVideo(ByRef videoId As Integer) As Boolean
        ' retry, errorOccurred, permissionValue, videoCreated and nextChapter live outside the
        ' loop so their values survive into the next pass; videoId is ByRef and keeps its value
        ' too.
        Dim retry As Boolean = True
        Dim errorOccurred As Boolean = False
        Dim permissionValue As Integer = 0
        Dim videoCreated As Boolean = False
        Dim nextChapter As Integer = 0

        ' A retry reuses the CV_Videos row and the chapters that an earlier pass completed. Rows
        ' and files from a chapter that failed part way stay.
        While retry = True

            ' Cleared on every pass, so the result reflects only the last pass.
            errorOccurred = False
            Dim cat_DB As Database = Nothing
            Dim connection As OleDbConnection = Nothing

            Dim sqlBroadcastDate As String = "NULL"
            Dim CategorySql As String
            Dim Command1 As OleDbCommand
            Dim DataSetAdapter As OleDbDataAdapter
            Dim DataSet As DataSet
            Dim SqlTxt As String
            Dim ObjectAddCmd As OleDbCommand
            Dim CategoryAvailTxt As String
            Dim ObjectChapterTitleCmd As OleDbCommand
            Dim ObjectChapterTitleAdapter As OleDbDataAdapter
            Dim ObjectChapterTitleDataSet As DataSet
            Dim ObjectChapterTitleDataTable As DataTable
            Dim chapterCommand As OleDbCommand
            Dim ChapterTitleTxt As String
            Dim ChapterCmd As OleDbCommand
            Dim ChapterAdapter As OleDbDataAdapter
            Dim ChapterDataSet As DataSet
            Dim ChapterDataTable As DataTable
            Dim duration As TimeSpan = TimeSpan.Zero

            Try
                ' Exit Try still runs Finally, where connection and cat_DB are Nothing on this
                ' path, and then moves on to the chapter phase with the earlier videoId and
                ' permissionValue.
                If videoCreated Then Exit Try

                For Each vid In fileNames
                    Dim tmpVideoDuration As Double = 0

                    tmpVideoDuration = VideoUtility.GetVideoDuration(vid, False)
                    ' Each file's seconds are rounded by CInt before they are summed, for example
                    ' 90.6 becomes 91 and 30.4 becomes 30, giving 121 seconds. A file whose
                    ' duration cannot be read throws and sends the pass to the Catch.
                    duration = duration.Add(TimeSpan.FromSeconds(CInt(tmpVideoDuration)))
                Next

                cat_DB = New Database(databasePath)
                connection = cat_DB.getConnection()

                Dim sql = "SELECT PermissionValue FROM CV_Categories WHERE ID=@ID"
                Dim cmd As OleDbCommand = New OleDbCommand(sql, connection)
                cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
                cmd.Parameters.Item("@ID").Value = categoryID
                ' The command gets its own new connection, which is opened and closed here. When
                ' no category row exists, ExecuteScalar returns Nothing and Convert.ToInt32 turns
                ' that into 0.
                cmd.Connection = New OleDbConnection(cat_DB.getConnectionString)
                Try
                    cmd.Connection.Open()
                    permissionValue = Convert.ToInt32(cmd.ExecuteScalar())
                Finally
                    cmd.Connection.Close()
                End Try
                cmd.Dispose()


                'Check if a category with my ID still exists...
                CategorySql = "SELECT ID FROM CV_Categories WHERE ID = " & categoryID & ";"
                Command1 = New OleDbCommand(CategorySql, connection)
                Command1.CommandTimeout = 30
                DataSetAdapter = New OleDbDataAdapter
                DataSetAdapter.SelectCommand = Command1
                DataSet = New DataSet
                ' Fill opens and closes the shared connection itself because it is not open here.
                DataSetAdapter.Fill(DataSet, "Table1")

                If DataSet.Tables(0).Rows.Count = 0 Then 'If can't find it, upload to this archive 
                    ' A category that has disappeared sends the video to category 0. The INSERT
                    ' and the following SELECT both use this value.
                    categoryID = 0
                End If

                'Close the reader.
                DataSet.Dispose()
                DataSetAdapter.Dispose()
                Command1.Dispose()

                'Create SQL statement
                SqlTxt = "INSERT INTO CV_Videos (CategoryID, VideoTitle, ObjectTypeID, PermissionValue) VALUES (" & categoryID & ", '" & title.Replace("'", "''") & "', 1," & permissionValue & ");"
                ObjectAddCmd = New OleDbCommand(SqlTxt, connection)

                ObjectAddCmd.Connection = New OleDbConnection(cat_DB.getConnectionString)
                Try
                    ObjectAddCmd.Connection.Open()
                    ObjectAddCmd.ExecuteNonQuery()
                Finally
                    ObjectAddCmd.Connection.Close()
                End Try
                ObjectAddCmd.Dispose()

                'Create SQL statement
                CategoryAvailTxt = "SELECT ID FROM CV_Videos WHERE CategoryID = " & categoryID & " AND VideoTitle = '" & title.Replace("'", "''") & "' AND ObjectTypeID=1 ORDER BY ID DESC;"
                ObjectChapterTitleCmd = New OleDbCommand(CategoryAvailTxt, connection)
                ObjectChapterTitleCmd.CommandTimeout = 30
                ObjectChapterTitleAdapter = New OleDbDataAdapter
                ObjectChapterTitleAdapter.SelectCommand = ObjectChapterTitleCmd
                ObjectChapterTitleDataSet = New DataSet
                ObjectChapterTitleAdapter.Fill(ObjectChapterTitleDataSet, "ChapterID")
                ObjectChapterTitleDataTable = ObjectChapterTitleDataSet.Tables("ChapterID")
                ' With ORDER BY ID DESC, row 0 is the highest matching ID, which is taken as the
                ' row just inserted. If there is no matching row, Rows(0) throws and the pass goes
                ' to the Catch.
                videoId = ObjectChapterTitleDataTable.Rows(0)("ID")
                ObjectChapterTitleCmd.Connection.Close()

                'Close the Reader.
                ObjectChapterTitleDataTable.Dispose()
                ObjectChapterTitleDataSet.Dispose()
                ObjectChapterTitleAdapter.Dispose()
                ObjectChapterTitleCmd.Dispose()

                Dim configFileName As String = System.IO.Path.ChangeExtension(filename, "edit")

                Dim configFileInfo = New System.IO.FileInfo(configFileName)

                If configFileInfo.Name.StartsWith("DVR_") Then
                    configFileName = configFileInfo.Directory.FullName & "/" & configFileInfo.Name.Substring(4)
                    configFileInfo = New System.IO.FileInfo(configFileName)
                End If

                ' A missing log, node or text leaves sqlBroadcastDate as NULL, so
                ' BroadcastDateTime is stored empty.
                If configFileInfo.Exists Then
                    Dim log = New Xml.XmlDocument
                    log.Load(configFileName)
                    Dim node As XmlNode = log.SelectSingleNode("/VideoRecorderLog/EditQueue/BroadcastDate")

                    If node IsNot Nothing Then
                        If node.InnerText <> String.Empty Then
                            ' The date is parsed with the current culture, the time part is
                            ' dropped, and the result is written as a #-delimited literal, for
                            ' example #2019-03-07#.
                            sqlBroadcastDate = "#" & DateTime.Parse(node.InnerText).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "#"
                        End If
                    End If

                End If

                'Update Chapter Title
                ChapterTitleTxt = "UPDATE CV_Videos SET CoverImageFile = '', " & _
                                  "Duration       = '" & ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(CInt(duration.TotalSeconds)) & "', " & _
                                  "ProdYear       = '', " & _
                                  "Producer       = '', " & _
                                  "ItemCode       = '', " & _
                                  "Distributor    = '', " & _
                                  "Description    = '', " & _
                                  "GradeLevel     = '', " & _
                                  "[Exists]       = 0, " & _
                                  "Source = '" & videoSource.Replace("'", "''") & "', " & _
                                  "LocationRef    = '" & CLng(Rnd() * 10 + 1) * 8379 * videoId & "', " & _
                                  "Attributes     = 1, " & _
                                  "Protected      = 0, " & _
                                  "BroadcastDateTime = " & sqlBroadcastDate & " " & _
                                  "WHERE ID = " & videoId & ";"
                ChapterCmd = New OleDbCommand(ChapterTitleTxt, connection)
                ChapterCmd.Connection = New OleDbConnection(cat_DB.getConnectionString)
                Try
                    ChapterCmd.Connection.Open()
                    ChapterCmd.ExecuteNonQuery()
                Finally
                    ChapterCmd.Connection.Close()
                End Try
                ChapterCmd.Dispose()
                ' This is set only after the UPDATE succeeds, so a pass that fails before this
                ' point runs the INSERT again on retry.
                videoCreated = True
            Catch ex As Exception
                ' Marking the error skips the chapter phase and leads to the retry prompt; no
                ' message text is kept from this phase.
                errorOccurred = True
                retry = True
            Finally
                If Not IsNothing(connection) Then
                    connection.Close()
                    connection.Dispose()
                End If

                If Not IsNothing(cat_DB) Then cat_DB.CloseDB()
            End Try

            Dim errMsg As String = ""
            If errorOccurred = False Then
                Try
                    cat_DB = New Database(Me.databasePath)
                    connection = cat_DB.getConnection()

                    ' Resumes after the chapters that an earlier pass finished; on the first pass
                    ' this is 0.
                    Dim chapterIndex As Integer = nextChapter

                    If Not fileNames Is Nothing Then
                        Do While chapterIndex < fileNames.Length
                            ' Lets the UI process pending messages between the long per-chapter
                            ' steps.
                            Application.DoEvents()
                            Dim Ext As String = Path.GetExtension(fileNames(chapterIndex))

                            'Determine the highest chapter number ID.
                            Dim newChapterNumber As Integer = 1
                            Dim chapterSQL As String = "SELECT Max(ChapterNumber) as HighestChapterNumber FROM CV_VideoChapters WHERE VideoID = " & videoId.ToString & ";"

                            ' Opened explicitly here and closed through chapterCommand.Connection
                            ' below, which is the same object. Without that close, the Open on the
                            ' next iteration would throw because the connection is already open.
                            connection.Open()


                            chapterCommand = New OleDbCommand(chapterSQL, connection)
                            chapterCommand.CommandTimeout = 30
                            ChapterAdapter = New OleDbDataAdapter
                            ChapterAdapter.SelectCommand = chapterCommand
                            ChapterDataSet = New DataSet
                            ChapterAdapter.Fill(ChapterDataSet, "Chapters")
                            ChapterDataTable = ChapterDataSet.Tables("Chapters")

                            newChapterNumber = 1
                            Try
                                If ChapterDataTable.Rows.Count > 0 Then
                                    If ChapterDataTable.Rows(0).ItemArray.Count > 0 Then
                                        Dim item = ChapterDataTable.Rows(0)(0)
                                        If (Not item Is Nothing) AndAlso (Not TypeOf item Is DBNull) Then
                                            ' Max returns DBNull when the video has no chapters,
                                            ' so the first chapter gets 1. If chapters 1 and 2
                                            ' exist, the new one gets 3. Any conversion error also
                                            ' falls back to 1.
                                            newChapterNumber = CInt(item) + 1
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                newChapterNumber = 1
                            End Try

                            'Close the Reader.
                            ChapterDataTable.Dispose()
                            ChapterDataSet.Dispose()
                            ChapterAdapter.Dispose()
                            chapterCommand.Connection.Close()
                            chapterCommand.Dispose()

                            'Set the Chapter Title
                            Dim ChapterTitle As String
                            If chapterNames Is Nothing Then
                                ' Without names, titles follow the computed number, so a resumed
                                ' video continues "Chapter 3", "Chapter 4".
                                ChapterTitle = "Chapter " & newChapterNumber
                            Else
                                ChapterTitle = chapterNames(chapterIndex)
                            End If

                            Dim videoLength As String = String.Empty
                            Try
                                'Test if video length can be properly detected
                                Dim detectedDuration As Double = 0
                                ' The duration is read a second time for the chapter. A file whose
                                ' length cannot be read shows a message and ends the import with
                                ' False, without deleting the chapters already stored.
                                detectedDuration = VideoUtility.GetVideoDuration(fileNames(chapterIndex), False)
                                videoLength = CInt(detectedDuration).ToString()
                            Catch ex As Exception
                                MsgBox("Could not detect video length." & vbCrLf & vbCrLf & "[" & fileNames(chapterIndex) & "] may contain unrecognised video stream." & vbCrLf & vbCrLf & ex.Message)
                                Return False
                            End Try

                            'Create SQL statement
                            Dim fileInfo As New FileInfo(fileNames(chapterIndex))
                            ' FileSize is stored in KB and rounded by CInt. For example, 1536000
                            ' bytes gives 1500, and 1536 bytes gives 1.5, which rounds to 2.
                            ChapterTitleTxt = "INSERT INTO CV_VideoChapters (VideoID, ChapterTitle, ChapterNumber, ChapterTime, FileExtension, FileSize, PermissionValue) VALUES (" & videoId & ", @ChapterTitle, " & newChapterNumber & ",'" & videoLength & "','" & Ext.Replace("'", "''") & "', " & CInt(fileInfo.Length / 1024) & "," & permissionValue & ");"
                            ChapterCmd = New OleDbCommand(ChapterTitleTxt, connection)
                            ' OleDb matches parameters by position; the title is the only one, and
                            ' a Nothing entry in chapterNames is stored as an empty string.
                            ChapterCmd.Parameters.AddWithValue("@ChapterTitle", If(ChapterTitle, String.Empty))

                            ' This replaces the shared connection passed to the constructor just
                            ' above, so the INSERT runs on its own connection.
                            ChapterCmd.Connection = New OleDbConnection(cat_DB.getConnectionString)
                            Try
                                ChapterCmd.Connection.Open()
                                ChapterCmd.ExecuteNonQuery()
                            Finally
                                ChapterCmd.Connection.Close()
                            End Try
                            ChapterCmd.Dispose()

                            'Get the inserted chapter ID.                        
                            ChapterTitleTxt = "SELECT ID FROM CV_VideoChapters WHERE VideoID =" & videoId & " AND ChapterNumber = " & newChapterNumber & ";"
                            ObjectChapterTitleCmd = New OleDbCommand(ChapterTitleTxt, connection)
                            ObjectChapterTitleCmd.CommandTimeout = 30
                            ObjectChapterTitleAdapter = New OleDbDataAdapter
                            ObjectChapterTitleAdapter.SelectCommand = ObjectChapterTitleCmd
                            ObjectChapterTitleDataSet = New DataSet
                            ObjectChapterTitleAdapter.Fill(ObjectChapterTitleDataSet, "ChapterID")
                            ObjectChapterTitleDataTable = ObjectChapterTitleDataSet.Tables("ChapterID")
                            ' Select returns the matching rows. If there are none, the array is
                            ' empty, the assignment to element 0 throws, and the pass goes to the
                            ' outer Catch.
                            Dim theChapter() As DataRow = ObjectChapterTitleDataTable.Select()
                            theChapter(0) = ObjectChapterTitleDataTable.Rows(0)

                            'Close the reader.
                            ObjectChapterTitleDataTable.Dispose()
                            ObjectChapterTitleDataSet.Dispose()
                            ObjectChapterTitleAdapter.Dispose()
                            ObjectChapterTitleCmd.Connection.Close()
                            ObjectChapterTitleCmd.Dispose()

                            'Construct the upload URL.
                            Dim destUrl As String = String.Format("{0}Files\{1}{2}", dataPath, theChapter(0)("ID"), Ext)

                            If File.Exists(destUrl) Then
                                ' Attributes are reset to Normal first because Delete fails on a
                                ' read-only file.
                                File.SetAttributes(destUrl, FileAttributes.Normal)
                                File.Delete(destUrl)
                            End If

                            Try
                                File.Copy(fileNames(chapterIndex), destUrl, True)
                                File.SetAttributes(destUrl, FileAttributes.Normal)
                            Catch ex As System.UnauthorizedAccessException
                                MsgBox("The current user account does not have permission to write to the ElvaRia Library Server video folder:" & vbCrLf & vbCrLf & _
                                    dataPath + "Files\" & vbCrLf & vbCrLf & _
                                    "Please ensure that the current user can read and write to this folder and then try again.", MsgBoxStyle.Exclamation, "ElvaRia Library")
                                Return False
                            Catch ex As System.IO.DirectoryNotFoundException
                                MsgBox("The ElvaRia Library Server binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & _
                                    dataPath + "Files\" & vbCrLf & vbCrLf & _
                                    "Please ensure that this folder can be accessed and then try again.", MsgBoxStyle.Exclamation, "ElvaRia Library")
                                Return False
                            Catch ex As System.IO.FileNotFoundException
                                MsgBox("An error has occurred whilst trying to locate the following video file:" & vbCrLf & vbCrLf & ex.FileName, MsgBoxStyle.Exclamation, "ElvaRia Library")
                                Return False
                            Catch ex As System.IO.IOException
                                MsgBox("An I/O error has occurred whilst transferring the compressed video to the ElvaRia Library Server file system. Error: -1511" & vbCrLf & vbCrLf & "Please try again." & vbCr & vbCr & "For more information please visit the ElvaRia Support website", MsgBoxStyle.Critical, "ElvaRia Library")
                                Return False
                            Catch ex As Exception
                                MsgBox("ElvaRia has detected that there is not enough hard drive space to add this video to the ElvaRia Library Server." & _
                             "Please make sure there is enough disk space on the server before trying again.", MsgBoxStyle.Critical, "ElvaRia Library")
                                Return False
                            End Try

                            Dim encryption As New Encryption()
                            ' Encryption is applied to the stored copy in place, after the copy
                            ' has been made writable.
                            encryption.EncryptFile(destUrl)
                            encryption = Nothing

                            Dim removeSourceFile As Boolean = True

                            ' removeSourceFile is always True, so every source file is removed
                            ' once its copy has been encrypted.
                            If removeSourceFile Then
                                If File.Exists(fileNames(chapterIndex)) Then
                                    File.SetAttributes(fileNames(chapterIndex), FileAttributes.Normal)
                                    File.Delete(fileNames(chapterIndex))
                                End If
                            End If
                            chapterIndex = chapterIndex + 1
                            ' nextChapter moves forward only after the copy, encryption and source
                            ' deletion succeed, so a retry starts with the first chapter that did
                            ' not finish.
                            nextChapter = chapterIndex
                            Application.DoEvents()
                        Loop
                    End If

                    'To allow application folder to be renamed, release file handle 
                    System.IO.Directory.SetCurrentDirectory(System.IO.Path.GetPathRoot(dataPath))
                    ' Clearing retry here is the only way the loop ends without a prompt.
                    retry = False
                Catch ex As Exception
                    ' The exception text is shown in the retry prompt. The working directory is
                    ' moved here as well so the failure path also releases it.
                    errMsg = ex.Message + vbCrLf & vbCrLf
                    System.IO.Directory.SetCurrentDirectory(System.IO.Path.GetPathRoot(dataPath))
                    errorOccurred = True
                    retry = True
                Finally
                    If Not IsNothing(connection) Then
                        connection.Close()
                        connection.Dispose()
                    End If

                    If Not IsNothing(cat_DB) Then cat_DB.CloseDB()
                End Try
            End If

            ' retry is still True only after a failure. Yes runs the import again, resuming after
            ' the steps already completed.
            If retry Then
                ' The prompt appears after a failure in either phase. No ends the loop with
                ' errorOccurred still True.
                Dim reply As MsgBoxResult = MsgBox("The ElvaRia Digital Video Recorder was not able to import the selected video to your ElvaRia Library Server." + vbCrLf + vbCrLf + errMsg + "Please check your connection to the ElvaRia Library Server." + vbCrLf + vbCrLf + "Try again?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "ElvaRia Digital Video Recorder")
                If reply = MsgBoxResult.Yes Then
                    retry = True
                Else
                    retry = False
                End If
            End If
        End While

        ' False if the last pass failed and the user declined to retry; the early Return False
        ' paths above never reach this line.
        Return Not errorOccurred
    End Function

End Class
