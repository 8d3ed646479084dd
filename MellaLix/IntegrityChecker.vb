' Removes rows whose referenced parent row no longer exists and deletes files on disk that no row
' describes, working against an OLE DB database and its Resources and Files folders. StartCheck
' gets one connection and passes it to a fixed sequence of check functions. Each check loads a
' table into a disconnected DataSet, probes the referenced table row by row with a second query,
' and issues a DELETE when the probe comes back empty. The shared connection is kept closed
' between statements: DataAdapter.Fill opens and closes it itself, and every DELETE opens and
' closes it explicitly. A check returning False makes StartCheck show that check's error code,
' while an exception raised outside a check's own Try ends the whole sequence.
Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' None of the functions declares a return type, so each returns Object holding a Boolean, and
''' StartCheck compares each result with False.
''' </summary>
Public Class IntegrityChecker
    Dim appPath As String = Windows.Forms.Application.StartupPath + "\"
    ''' <summary>
    ''' The checks run in dependency order. Videos are cleaned first, then chapters whose video is
    ''' gone, then chapter files with no row, so files of chapters removed a moment earlier are
    ''' deleted in the same run. Resources follow the same row-then-file order, and the lesson
    ''' content checks come last so references to resources and chapters dropped above are cleared
    ''' too. The function returns True however many checks reported a failure.
    ''' </summary>
    Public Function StartCheck()
        Dim db As New Database
        Dim cn As OleDbConnection
        ' The checks expect this connection to be closed, because OleDbConnection.Open throws when
        ' the connection is already open.
        cn = db.GetConnection()
        ' The Finally closes and disposes the connection even when a check throws, but the
        ' exception still reaches the caller and the remaining checks are skipped.
        Try
        ' Each If only reports; a False result does not stop the checks that follow.
        If VideoTableCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1301" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If CategorytoParentCategoryCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1302" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If ChapterstoVideoCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1303" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If VideoChaptersFileCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1305" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If ResourcetoVideoCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1306" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If ResourceFilesCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1308" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If LessonContentstoLessonCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1309" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If LessonContentstoResourceCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1310" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If LessonContentstoVideoChapterCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1311" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        If RemoteResourcestoLessonCheck(cn) = False Then
            MsgBox("An error has occurred during an integrity check of ElvaRia database. Error: -1312" + vbCr + vbCr + _
            "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://" + ElvaRia.Resources.LocalWebSite + "/support", MsgBoxStyle.Critical, "ElvaRia Publisher")
        End If
        Finally
            cn.Close()
            cn.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Deletes every CV_Videos row whose VideoTitle and CoverImageFile are both the string '-1'; a
    ''' row with only one of the two set to '-1' is kept. It returns True, and a database error
    ''' surfaces as an exception rather than as False.
    ''' </summary>
    Public Function VideoTableCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "DELETE FROM CV_Videos WHERE VideoTitle = '-1' AND CoverImageFile = '-1';"
        Dim getVideos As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        ' Opening before ExecuteNonQuery and closing right after leaves the shared connection in
        ' the closed state that later Fill and Open calls rely on.
        getVideos.Connection.Open()
        getVideos.ExecuteNonQuery()
        getVideos.Connection.Close()
        Return True
    End Function

    ''' <summary>
    ''' Checks from row to file for resources: each CV_Resources row is deleted when its expected
    ''' file is missing. The file name is the ID followed directly by the Filename column with no
    ''' separator. ResourceFilesCheck compares Filename with a file's extension, so ID 12 with
    ''' Filename '.pdf' gives DataPath + 'Resources/12.pdf'.
    ''' </summary>
    Public Function ResourceFileCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        Dim ResourceFileName As String
        SQL = "SELECT * FROM CV_Resources;"
        Dim getResources As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        ' CommandTimeout is in seconds, so this query may run 30 seconds before OleDb throws.
        getResources.CommandTimeout = 30
        Dim adpResources As New Global.System.Data.OleDb.OleDbDataAdapter
        adpResources.SelectCommand = getResources

        Dim dsResources As New Global.System.Data.DataSet
        ' Fill opens the closed connection, copies all rows into dsResources and closes it again.
        ' The loop therefore iterates an in-memory copy, and the DELETEs it issues do not change
        ' the rows being iterated.
        adpResources.Fill(dsResources, "Resources")

        Dim dtResources As DataTable = dsResources.Tables("Resources")

        For Each ResourceEntry As DataRow In dtResources.Rows
            ResourceFileName = ResourceEntry("ID") & ResourceEntry("Filename")
            Dim ResourceFileLocation As String
            ' The path is plain string concatenation, so it depends on DataPath ending in a
            ' separator.
            ResourceFileLocation = LibraryMain.DataPath + "Resources/" + ResourceFileName
            If Not System.IO.File.Exists(ResourceFileLocation) Then
                Dim SQLDelete As String
                SQLDelete = "DELETE FROM CV_Resources WHERE ID = " & ResourceEntry("ID") & ";"
                Dim deleteResource As New Global.System.Data.OleDb.OleDbCommand(SQLDelete, cn)
                deleteResource.Connection.Open()
                deleteResource.ExecuteNonQuery()
                deleteResource.Connection.Close()
            End If
        Next
        dsResources.Dispose()
        adpResources.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Checks from file to row: every file directly inside DataPath + 'Resources' is deleted unless
    ''' CV_Resources has a row with the ID taken from the file name and a Filename equal to the
    ''' file's extension. It returns False at the first file it cannot delete, leaving the files
    ''' after it unchecked in this run.
    ''' </summary>
    Public Function ResourceFilesCheck(ByVal cn As OleDbConnection)
        ' GetFiles throws if the folder does not exist; nothing here catches it, so StartCheck's
        ' sequence ends at this point.
        Dim FileList = IO.Directory.GetFiles(LibraryMain.DataPath + "Resources")
        For Each sFile As String In FileList
            Dim ResourceFileFullName As String = sFile
            Dim ResourceFileName As String = Path.GetFileNameWithoutExtension(ResourceFileFullName)
            Dim splitLine()
            ' The ID is the text before the first space of the name without its extension. '12
            ' Intro.pdf' gives '12 Intro', tokens '12' and 'Intro', and FileID 12; '12.pdf' also
            ' gives 12.
            splitLine = Split(ResourceFileName, " ")
            Dim FileID As Integer
            Try
                ' Assigning the string token to an Integer converts it implicitly. A token such as
                ' 'notes' throws, the Catch stores -1, and the query then looks for ID -1.
                FileID = splitLine(0)
            Catch ex As Exception
                FileID = "-1"
            End Try

            Dim SQL As String
            ' OLE DB binds ? placeholders by position, so the name given to AddWithValue below is
            ' ignored and only the order in which parameters are added matters.
            SQL = "SELECT ID FROM CV_Resources WHERE Filename = ?" & _
            " AND ID=" & FileID & ";"
            Dim getResource As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
            ' Path.GetExtension keeps the leading dot, so '12 Intro.pdf' is compared as '.pdf'.
            ' Both ID and extension must match one row, so a file whose extension differs from its
            ' row's Filename is deleted.
            getResource.Parameters.AddWithValue("@Filename", Path.GetExtension(ResourceFileFullName))
            getResource.CommandTimeout = 30
            Dim adpResource As New Global.System.Data.OleDb.OleDbDataAdapter
            adpResource.SelectCommand = getResource
            Dim dsResource As New Global.System.Data.DataSet
            adpResource.Fill(dsResource, "ResourceFile")
            Dim dtResource As DataTable = dsResource.Tables("ResourceFile")
            If dtResource.Rows.Count < 1 Then
                'Delete file from user's folder, since it is not in the database
                Try
                    ' The attributes are reset to Normal first because File.Delete refuses to
                    ' remove read-only files.
                    System.IO.File.SetAttributes(ResourceFileFullName, IO.FileAttributes.Normal)
                    System.IO.File.Delete(ResourceFileFullName)
                Catch ex As Exception
                    ' Returning here abandons the loop, so any later files wait until the next
                    ' run.
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Applies the same row-to-file check as ResourceFileCheck to CV_VideoChapters. The expected
    ''' file is DataPath + 'Files/' + ID + FileExtension, so ID 7 with '.mp4' needs 'Files/7.mp4',
    ''' and a row without that file is deleted. It returns True.
    ''' </summary>
    Public Function VideoChapterFileCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        Dim VideoChapterFileName As String
        SQL = "SELECT * FROM CV_VideoChapters;"
        Dim getVideoChapters As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getVideoChapters.CommandTimeout = 30
        Dim adpVideoChapters As New Global.System.Data.OleDb.OleDbDataAdapter
        adpVideoChapters.SelectCommand = getVideoChapters

        Dim dsVideoChapters As New Global.System.Data.DataSet
        Dim VideoChapterLocation As String
        adpVideoChapters.Fill(dsVideoChapters, "Chapters")

        Dim dtVideoChapters As DataTable = dsVideoChapters.Tables("Chapters")

        For Each VideoChapterEntry As DataRow In dtVideoChapters.Rows
            VideoChapterFileName = VideoChapterEntry("ID") & VideoChapterEntry("FileExtension")
            VideoChapterLocation = LibraryMain.DataPath + "Files/" + VideoChapterFileName
            If Not System.IO.File.Exists(VideoChapterLocation) Then
                Dim SQLDelete As String
                SQLDelete = "DELETE FROM CV_VideoChapters WHERE ID=" & VideoChapterEntry("ID") & ";"
                Dim deleteChapter As New Global.System.Data.OleDb.OleDbCommand(SQLDelete, cn)
                deleteChapter.Connection.Open()
                deleteChapter.ExecuteNonQuery()
                deleteChapter.Connection.Close()
            End If
        Next
        dsVideoChapters.Dispose()
        adpVideoChapters.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Checks from file to row over DataPath + 'Files'. A file is deleted unless CV_VideoChapters
    ''' has a row with the ID before the first space of its name and a FileExtension equal to its
    ''' extension, so '7 Intro.mp4' must match ID 7 and '.mp4'. It returns False at the first file
    ''' that cannot be deleted.
    ''' </summary>
    Public Function VideoChaptersFileCheck(ByVal cn As OleDbConnection)
        Dim FileList = IO.Directory.GetFiles(LibraryMain.DataPath + "Files")
        For Each sFile As String In FileList
            Dim VideoChapterFileFullName As String = sFile
            Dim VideoChapterFileName As String = Path.GetFileNameWithoutExtension(VideoChapterFileFullName)
            Dim splitLine()
            splitLine = Split(VideoChapterFileName, " ")
            Dim FileID As Integer = 0
            Try
                ' Unlike ResourceFilesCheck, a non-numeric first token leaves FileID at 0,
                ' so the lookup uses ID 0.
                FileID = splitLine(0)
            Catch ex As Exception
            End Try

            Dim SQL As String
            SQL = "SELECT ID FROM CV_VideoChapters WHERE FileExtension = ?" & _
            " AND ID=" & FileID & ";"
            Dim getVideoChapters As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
            ' The extension, dot included, binds to the single positional ? in the SQL text above.
            getVideoChapters.Parameters.AddWithValue("@FileExtension", Path.GetExtension(VideoChapterFileFullName))
            getVideoChapters.CommandTimeout = 30
            Dim adpVideoChapters As New Global.System.Data.OleDb.OleDbDataAdapter
            adpVideoChapters.SelectCommand = getVideoChapters
            Dim dsVideoChapters As New Global.System.Data.DataSet
            adpVideoChapters.Fill(dsVideoChapters, "ChapterFile")
            Dim dtVideoChapters As DataTable = dsVideoChapters.Tables("ChapterFile")
            If dtVideoChapters.Rows.Count < 1 Then
                'Delete file from user's folder, since it is not in the database
                Try
                    ' As in ResourceFilesCheck, read-only files must have their attribute cleared
                    ' before File.Delete can remove them.
                    System.IO.File.SetAttributes(VideoChapterFileFullName, IO.FileAttributes.Normal)
                    System.IO.File.Delete(VideoChapterFileFullName)
                Catch ex As Exception
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Deletes each CV_Resources row whose VideoID matches no CV_Videos.ID. In StartCheck it runs
    ''' before ResourceFilesCheck, so files of resources dropped here lose their row and are removed
    ''' later in the same run.
    ''' </summary>
    Public Function ResourcetoVideoCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "SELECT * FROM CV_Resources;"
        Dim getResources As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getResources.CommandTimeout = 30
        Dim adpResources As New Global.System.Data.OleDb.OleDbDataAdapter
        adpResources.SelectCommand = getResources

        Dim dsResources As New Global.System.Data.DataSet
        adpResources.Fill(dsResources, "Resources")

        Dim dtResources As DataTable = dsResources.Tables("Resources")

        For Each ResourceEntry As DataRow In dtResources.Rows
            Dim SQL2 As String
            ' Every resource gets its own probe SELECT, and Fill opens and closes the connection
            ' for each one, so N resources mean N extra round trips.
            SQL2 = "SELECT ID FROM CV_Videos WHERE ID=" & ResourceEntry("VideoID") & ";"
            Dim getVideos As New Global.System.Data.OleDb.OleDbCommand(SQL2, cn)
            getVideos.CommandTimeout = 30
            Dim adpVideos As New Global.System.Data.OleDb.OleDbDataAdapter
            adpVideos.SelectCommand = getVideos
            Dim dsVideos As New Global.System.Data.DataSet
            adpVideos.Fill(dsVideos, "Videos")
            Dim dtVideos As DataTable = dsVideos.Tables("Videos")
            If dtVideos.Rows.Count < 1 Then
                'Video doesn't exist, then delete resource
                Try
                    Dim SQL3 As String
                    SQL3 = "DELETE FROM CV_Resources WHERE ID=" & ResourceEntry("ID") & ";"
                    Dim deleteResource As New Global.System.Data.OleDb.OleDbCommand(SQL3, cn)
                    deleteResource.Connection.Open()
                    deleteResource.ExecuteNonQuery()
                    deleteResource.Connection.Close()
                Catch ex As Exception
                    ' Only the DELETE is guarded. The connection is closed so the next check can
                    ' open it, and False makes StartCheck report the error. A failing probe Fill
                    ' is not caught here and ends StartCheck's sequence.
                    cn.Close()
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Removes lesson content rows whose LessonID no longer exists in CV_Lessons.
    ''' </summary>
    Public Function LessonContentstoLessonCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "SELECT * FROM CV_LessonContent;"
        Dim getLessonContent As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getLessonContent.CommandTimeout = 30
        Dim adpLessonContent As New Global.System.Data.OleDb.OleDbDataAdapter
        adpLessonContent.SelectCommand = getLessonContent

        Dim dsLessonContent As New Global.System.Data.DataSet
        adpLessonContent.Fill(dsLessonContent, "LessonContent")

        Dim dtLessonContent As DataTable = dsLessonContent.Tables("LessonContent")

        For Each LessonContentEntry As DataRow In dtLessonContent.Rows
            Dim SQL2 As String
            SQL2 = "SELECT LessonID FROM CV_Lessons WHERE LessonID=" & LessonContentEntry("LessonID") & ";"
            Dim getLessons As New Global.System.Data.OleDb.OleDbCommand(SQL2, cn)
            getLessons.CommandTimeout = 30
            Dim adpLessons As New Global.System.Data.OleDb.OleDbDataAdapter
            adpLessons.SelectCommand = getLessons
            Dim dsLessons As New Global.System.Data.DataSet
            adpLessons.Fill(dsLessons, "Lessons")
            Dim dtLessons As DataTable = dsLessons.Tables("Lessons")
            If dtLessons.Rows.Count < 1 Then
                'Lesson doesn't exist, then delete lesson content
                Try
                    Dim SQL3 As String
                    ' The DELETE matches on LessonID, so all content rows of a missing lesson go
                    ' at once. With three rows for missing lesson 4, the first iteration deletes
                    ' all three and the next two probe again and affect zero rows.
                    SQL3 = "DELETE FROM CV_LessonContent WHERE LessonID=" & LessonContentEntry("LessonID") & ";"
                    Dim deleteLessonContent As New Global.System.Data.OleDb.OleDbCommand(SQL3, cn)
                    deleteLessonContent.Connection.Open()
                    deleteLessonContent.ExecuteNonQuery()
                    deleteLessonContent.Connection.Close()
                Catch ex As Exception
                    cn.Close()
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Only Type 2 lesson content is checked here: its ContentID is looked up as a CV_Resources.ID,
    ''' and the row is deleted if no resource has that ID. It runs after ResourcetoVideoCheck, so
    ''' content pointing at resources removed there is cleared too.
    ''' </summary>
    Public Function LessonContentstoResourceCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "SELECT ContentID FROM CV_LessonContent WHERE Type=2;"
        Dim getLessonContent As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getLessonContent.CommandTimeout = 30
        Dim adpLessonContent As New Global.System.Data.OleDb.OleDbDataAdapter
        adpLessonContent.SelectCommand = getLessonContent

        Dim dsLessonContent As New Global.System.Data.DataSet
        adpLessonContent.Fill(dsLessonContent, "LessonContent")

        Dim dtLessonContent As DataTable = dsLessonContent.Tables("LessonContent")

        For Each LessonContentEntry As DataRow In dtLessonContent.Rows
            Dim SQL2 As String
            SQL2 = "SELECT ID FROM CV_Resources WHERE ID=" & LessonContentEntry("ContentID") & ";"
            Dim getLessonResources As New Global.System.Data.OleDb.OleDbCommand(SQL2, cn)
            getLessonResources.CommandTimeout = 30
            Dim adpLessonResources As New Global.System.Data.OleDb.OleDbDataAdapter
            adpLessonResources.SelectCommand = getLessonResources
            Dim dsLessonResources As New Global.System.Data.DataSet
            adpLessonResources.Fill(dsLessonResources, "Resources")
            Dim dtLessonResources As DataTable = dsLessonResources.Tables("Resources")
            If dtLessonResources.Rows.Count < 1 Then
                'Resource doesn't exist, then delete lesson content
                Try
                    Dim SQL3 As String
                    ' Limiting the DELETE to Type=2 spares Type 1 rows with the same numeric
                    ' ContentID, whose IDs refer to CV_VideoChapters. Every Type 2 row with this
                    ' ContentID is removed, whichever lesson it belongs to.
                    SQL3 = "DELETE FROM CV_LessonContent WHERE ContentID=" & LessonContentEntry("ContentID") & " AND Type=2;"
                    Dim deleteLessonContent As New Global.System.Data.OleDb.OleDbCommand(SQL3, cn)
                    deleteLessonContent.Connection.Open()
                    deleteLessonContent.ExecuteNonQuery()
                    deleteLessonContent.Connection.Close()
                Catch ex As Exception
                    cn.Close()
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Handles Type 1 content in the same way, with ContentID looked up as a CV_VideoChapters.ID.
    ''' It runs after ChapterstoVideoCheck, so content pointing at chapters deleted there is removed
    ''' in the same run.
    ''' </summary>
    Public Function LessonContentstoVideoChapterCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "SELECT ContentID FROM CV_LessonContent WHERE Type=1;"
        Dim getLessonContent As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getLessonContent.CommandTimeout = 30
        Dim adpLessonContent As New Global.System.Data.OleDb.OleDbDataAdapter
        adpLessonContent.SelectCommand = getLessonContent

        Dim dsLessonContent As New Global.System.Data.DataSet
        adpLessonContent.Fill(dsLessonContent, "LessonContent")

        Dim dtLessonContent As DataTable = dsLessonContent.Tables("LessonContent")

        For Each LessonContentEntry As DataRow In dtLessonContent.Rows
            Dim SQL2 As String
            SQL2 = "SELECT ID FROM CV_VideoChapters WHERE ID=" & LessonContentEntry("ContentID") & ";"
            Dim getVideoChapters As New Global.System.Data.OleDb.OleDbCommand(SQL2, cn)
            getVideoChapters.CommandTimeout = 30
            Dim adpVideoChapters As New Global.System.Data.OleDb.OleDbDataAdapter
            adpVideoChapters.SelectCommand = getVideoChapters
            Dim dsVideoChapters As New Global.System.Data.DataSet
            adpVideoChapters.Fill(dsVideoChapters, "Chapters")
            Dim dtVideoChapters As DataTable = dsVideoChapters.Tables("Chapters")
            If dtVideoChapters.Rows.Count < 1 Then
                'Video chapter doesn't exist, then delete lesson content reference
                Try
                    Dim SQL3 As String
                    ' Restricting to Type=1 leaves Type 2 rows with the same ContentID untouched,
                    ' because those numbers belong to CV_Resources.
                    SQL3 = "DELETE FROM CV_LessonContent WHERE ContentID=" & LessonContentEntry("ContentID") & " AND Type=1;"
                    Dim deleteLessonContent As New Global.System.Data.OleDb.OleDbCommand(SQL3, cn)
                    deleteLessonContent.Connection.Open()
                    deleteLessonContent.ExecuteNonQuery()
                    deleteLessonContent.Connection.Close()
                Catch ex As Exception
                    cn.Close()
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Deletes categories whose ParentID names no existing category; rows with ParentID 0 are
    ''' excluded by the WHERE clause and never treated as orphans. The rows are read once, sorted by
    ''' ParentID, so a chain is fully removed in one pass only when a parent sorts before its child.
    ''' </summary>
    Public Function CategorytoParentCategoryCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "SELECT ID, ParentID FROM CV_Categories WHERE ParentID <> 0 ORDER BY ParentID;"
        Dim getCategories As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getCategories.CommandTimeout = 30
        Dim adpCategories As New Global.System.Data.OleDb.OleDbDataAdapter
        adpCategories.SelectCommand = getCategories

        Dim dsCategories As New Global.System.Data.DataSet
        adpCategories.Fill(dsCategories, "Categories")

        Dim dtCategories As DataTable = dsCategories.Tables("Categories")

        For Each CatEntry As DataRow In dtCategories.Rows
            Dim SQL2 As String
            SQL2 = "SELECT ID FROM CV_Categories WHERE ID=" & CInt(CatEntry("ParentID")) & ";"
            Dim getParentCategories As New Global.System.Data.OleDb.OleDbCommand(SQL2, cn)
            getParentCategories.CommandTimeout = 30
            Dim adpParentCategories As New Global.System.Data.OleDb.OleDbDataAdapter
            adpParentCategories.SelectCommand = getParentCategories
            Dim dsParentCategories As New Global.System.Data.DataSet
            adpParentCategories.Fill(dsParentCategories, "ParentCategories")
            Dim dtParentCategories As DataTable = dsParentCategories.Tables("ParentCategories")
            ' Suppose category 9 has ParentID 5, which is missing, and category 12 has ParentID 9.
            ' Sorted by ParentID, 9 is handled first and deleted, then 12's probe for 9 finds
            ' nothing and 12 goes too. If the child sorted first instead, its parent would still
            ' exist when probed, and the child would survive until the next run.
            If dtParentCategories.Rows.Count < 1 Then
                'Parent Category doesn't exist, then delete category
                Try
                    Dim SQL3 As String
                    SQL3 = "DELETE FROM CV_Categories WHERE ID=" & CatEntry("ID") & ";"
                    Dim deleteCat As New Global.System.Data.OleDb.OleDbCommand(SQL3, cn)
                    deleteCat.Connection.Open()
                    deleteCat.ExecuteNonQuery()
                    deleteCat.Connection.Close()
                Catch ex As Exception
                    cn.Close()
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Deletes CV_VideoChapters rows whose VideoID matches no CV_Videos.ID. It runs right after
    ''' VideoTableCheck, so chapters of videos removed there are caught, and before
    ''' VideoChaptersFileCheck, which then deletes those chapters' files.
    ''' </summary>
    Public Function ChapterstoVideoCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "SELECT ID, VideoID FROM CV_VideoChapters;"
        Dim getChapters As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getChapters.CommandTimeout = 30
        Dim adpChapters As New Global.System.Data.OleDb.OleDbDataAdapter
        adpChapters.SelectCommand = getChapters

        Dim dsChapters As New Global.System.Data.DataSet
        adpChapters.Fill(dsChapters, "Chapters")

        Dim dtChapters As DataTable = dsChapters.Tables("Chapters")

        For Each ChapterEntry As DataRow In dtChapters.Rows
            Dim SQL2 As String
            SQL2 = "SELECT ID FROM CV_Videos WHERE ID=" & ChapterEntry("VideoID") & ";"
            Dim getVideos As New Global.System.Data.OleDb.OleDbCommand(SQL2, cn)
            getVideos.CommandTimeout = 30
            Dim adpVideos As New Global.System.Data.OleDb.OleDbDataAdapter
            adpVideos.SelectCommand = getVideos
            Dim dsVideos As New Global.System.Data.DataSet
            adpVideos.Fill(dsVideos, "Videos")
            Dim dtVideos As DataTable = dsVideos.Tables("Videos")
            If dtVideos.Rows.Count < 1 Then
                'Video doesn't exist, then delete chapter
                Try
                    Dim SQL3 As String
                    SQL3 = "DELETE FROM CV_VideoChapters WHERE ID=" & ChapterEntry("ID") & ";"
                    Dim deleteChapter As New Global.System.Data.OleDb.OleDbCommand(SQL3, cn)
                    deleteChapter.Connection.Open()
                    deleteChapter.ExecuteNonQuery()
                    deleteChapter.Connection.Close()
                Catch ex As Exception
                    cn.Close()
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Deletes remote resource rows whose LessonID matches no lesson. Only LessonID is selected, so
    ''' the DELETE removes every remote resource of a missing lesson at once, and repeated LessonIDs
    ''' in the in-memory list simply delete nothing on later iterations.
    ''' </summary>
    Public Function RemoteResourcestoLessonCheck(ByVal cn As OleDbConnection)
        Dim SQL As String
        SQL = "SELECT LessonID FROM CV_RemoteResources;"
        Dim getRemoteResources As New Global.System.Data.OleDb.OleDbCommand(SQL, cn)
        getRemoteResources.CommandTimeout = 30
        Dim adpRemoteResources As New Global.System.Data.OleDb.OleDbDataAdapter
        adpRemoteResources.SelectCommand = getRemoteResources

        Dim dsRemoteResources As New Global.System.Data.DataSet
        adpRemoteResources.Fill(dsRemoteResources, "RemoteResources")

        Dim dtRemoteResources As DataTable = dsRemoteResources.Tables("RemoteResources")

        For Each RemoteResourceEntry As DataRow In dtRemoteResources.Rows
            Dim SQL2 As String
            SQL2 = "SELECT LessonID FROM CV_Lessons WHERE LessonID=" & RemoteResourceEntry("LessonID") & ";"
            Dim getLessons As New Global.System.Data.OleDb.OleDbCommand(SQL2, cn)
            getLessons.CommandTimeout = 30
            Dim adpLessons As New Global.System.Data.OleDb.OleDbDataAdapter
            adpLessons.SelectCommand = getLessons
            Dim dsLessons As New Global.System.Data.DataSet
            adpLessons.Fill(dsLessons, "Lessons")
            Dim dtLessons As DataTable = dsLessons.Tables("Lessons")
            If dtLessons.Rows.Count < 1 Then
                'Lesson doesn't exist, then delete remote resource
                Try
                    Dim SQL3 As String
                    SQL3 = "DELETE FROM CV_RemoteResources WHERE LessonID=" & RemoteResourceEntry("LessonID") & ";"
                    Dim deleteRemoteResource As New Global.System.Data.OleDb.OleDbCommand(SQL3, cn)
                    deleteRemoteResource.Connection.Open()
                    deleteRemoteResource.ExecuteNonQuery()
                    deleteRemoteResource.Connection.Close()
                Catch ex As Exception
                    cn.Close()
                    ' This check shows its own message before returning False, so a failure here
                    ' produces two dialogs: this one and StartCheck's -1312 message.
                    MsgBox("ERROR in remoteresource integrity check")
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
End Class
