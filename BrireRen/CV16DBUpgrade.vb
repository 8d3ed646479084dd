' Brings the database schema up to version 1.6 by adding columns to CV_Lessons, CV_Videos,
' CV_VideoChapters and CV_Categories. StartUpgrade opens one OleDb connection and, for each
' column, runs a probe SELECT through DbUpgradeUtilities. Only when the probe reports the column
' missing does it call the matching Add method, which runs its ALTER and any back-fill UPDATE on
' the same open connection. Because every step probes first, running the upgrade again on an
' already upgraded database adds nothing. AddSubtitleFileEntries works apart from that chain,
' through the FenviNor data layer, and marks chapters whose subtitle file is on disk.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.IO
Imports System.Threading

Class CV16DBUpgrade

    ''' <summary>
    ''' The class keeps no fields, so every method works only on the connection or objects it is
    ''' given or creates.
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Public Sub-routine "

    ''' <summary>
    ''' All steps share one connection. An exception in any step is written to the console and skips
    ''' the remaining steps. The function returns False when a step throws, otherwise True.
    ''' </summary>
    Public Function StartUpgrade() As Boolean

        ServerLog.Log("Upgrading ElvaRia Publisher database to Version 1.6")

        Dim dbobj As New Database
        Dim tempDBConn As OleDbConnection = dbobj.GetConnection

        ' Open sits inside the Try, so a connection that cannot be opened ends in the Catch with
        ' False, and the Finally still runs Close.
        Try
            tempDBConn.Open()

            'This is to add a new column CV_Lessons "DateCreated"
            If Not EnsureCV_DateCreatedExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Lessons does not have the DateCreated column.")
                AddCV_DateCreatedToDatabase(tempDBConn)
            End If

            'This is to add CV_Video "Exportable" Column
            If Not EnsureCV_ExportableExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Videos does not have the Exportable column.")
                AddCV_ExportableColumn(tempDBConn)
            End If


            ' The probe and the ALTER both use the column name SubtitleAvailable, so the log text
            ' on the next line does not affect which column is checked or added.
            If Not EnsureCV_SubtitleExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_VideoChapters does not have the SubtitlesAvailable column.")
                AddCV_SubtitleColumn(tempDBConn)
            End If

            'This is to add CV_Video "GlobalID" column
            If Not EnsureCV_GlobalIDExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Videos does not have the GlobalID column.")
                addCV_GlobalIDColumn(tempDBConn)
            End If

            'This is to add CV_VideoChapter "Checksum" Column
            If Not EnsureCV_ChecksumExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_VideoChapters does not have the Checksum column.")
                AddCV_ChecksumColumn(tempDBConn)
            End If

            'This is to add CV_Videos "HomeURL" column
            If Not EnsureCV_HomeURLExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Videos does not have the HomeURL column.")
                addCV_HomeURLColumn(tempDBConn)
            End If

            ' Each probe-and-add pair is independent, so a column added here does not depend on
            ' the HomeURL step above having succeeded.
            If Not EnsureCV_HomeEmbeddedLinkExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Videos does not have the HomeEmbeddedLink column.")
                AddCV_HomeEmbeddedLinkColumn(tempDBConn)
            End If

            'This is to add CV_Videos "HomeID" column
            If Not EnsureCV_HomeIDExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Videos does not have the HomeID column")
                AddCV_HomeIDColumn(tempDBConn)
            End If

            If Not EnsureCV_HomeStatusExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Videos does not have the HomeStatus Column")
                AddCV_HomeStatusColumn(tempDBConn)
            End If

            ' Probes CV_Categories rather than CV_Videos, so the HomeStatus column is handled
            ' separately for each of the two tables.
            If Not ensureCV_HomeStatusCategoryExistsInDatabase(tempDBConn) Then
                ServerLog.Log("CV_Categories does not have the HomeStatus Column")
                AddCV_HomeStatusCategoryColumn(tempDBConn)
            End If

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            ' Returning from the Catch still runs the Finally first, so the connection is closed
            ' on both the failure and the success path.
            Return False
        Finally
            tempDBConn.Close()
        End Try

        ' True means only that no step threw. The Boolean results of the Add methods are not
        ' inspected, so a failed ALTER that returns without throwing still leads here.
        Return True

    End Function

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Returns True exactly when the helper's result for the probe SELECT is zero or more. Any
    ''' negative result is read as the column being absent. The other Ensure methods use the same
    ''' rule.
    ''' </summary>
    Private Function EnsureCV_DateCreatedExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean

        'to check if the database contains "DateCreated" column for table "Lesson"
        Dim testSql As String = "SELECT DateCreated FROM CV_Lessons;"

        'If the database does not return error on retrieving resolution then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False

    End Function

    Private Function AddCV_DateCreatedToDatabase(ByVal dbConn As OleDbConnection) As Boolean
        'add the "DateCreated" attribute to the CV_Lessons table
        Dim sqlList As New List(Of String)

        ' The DEFAULT of an empty string supplies a value for the NOT NULL column when a row is
        ' written without DateCreated.
        sqlList.Add("ALTER TABLE CV_Lessons ADD COLUMN DateCreated TEXT NOT NULL DEFAULT '';")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function AddCV_ExportableColumn(ByVal dbConn As OleDbConnection) As Boolean

        Dim sqlList As New List(Of String)
        ' Runs before the UPDATE in list order, because the UPDATE names the column this statement
        ' creates.
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN Exportable INT NOT NULL DEFAULT '1';")
        ' Back-fills any row the ALTER left NULL, so that every existing video ends with
        ' Exportable = 1.
        sqlList.Add("UPDATE CV_Videos SET Exportable = 1 WHERE Exportable IS NULL;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsureCV_ExportableExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean

        'to check if the database contains "Exportable" column
        Dim testSql As String = "SELECT Exportable FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False

    End Function

    Private Function AddCV_SubtitleColumn(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_VideoChapters ADD COLUMN SubtitleAvailable INT NOT NULL DEFAULT '0';")
        ' Back-filling to 0 puts every existing chapter into the set that AddSubtitleFileEntries
        ' scans, because its query selects only rows with SubtitleAvailable = 0.
        sqlList.Add("UPDATE CV_VideoChapters SET SubtitleAvailable = 0 WHERE SubtitleAvailable IS NULL;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsureCV_SubtitleExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean

        'to check if the database contains "SubtitleAvailable" column
        Dim testSql As String = "SELECT SubtitleAvailable FROM CV_VideoChapters;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False

    End Function

    Private Function AddCV_GlobalIDColumn(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        ' No default and no back-fill, so existing videos keep a NULL GlobalID.
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN GlobalID Long Integer;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsureCV_GlobalIDExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean

        'to check if the database contains "GlobalID" column
        Dim testSql As String = "SELECT GlobalID FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Public because DbUpgradeAll calls it on its own open connection to decide whether to back up
    ''' the database file before StartUpgrade runs.
    ''' </summary>
    Public Function EnsureCV_ChecksumExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        'to check if the database contains "Checksum" column
        Dim testSql As String = "SELECT Checksum FROM CV_VideoChapters;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function AddCV_ChecksumColumn(ByVal dbConn As OleDbConnection) As Boolean

        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_VideoChapters ADD COLUMN Checksum VarChar;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True

    End Function

    Private Function EnsureCV_HomeURLExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean

        'to check if the database contains "HomeURL" column
        Dim testSql As String = "SELECT HomeURL FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False

    End Function

    Public Function addCV_HomeURLColumn(ByVal dbConn As OleDbConnection) As Boolean

        Dim sqlList As New List(Of String)
        ' No back-fill follows, so existing videos keep a NULL HomeURL until something else writes
        ' it.
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN HomeURL VarChar;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True

    End Function

    Private Function EnsureCV_HomeIDExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean

        'to check if the database contains "HomeID" column
        Dim testSql As String = "SELECT HomeID FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function AddCV_HomeIDColumn(ByVal dbConn As OleDbConnection) As Boolean

        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN HomeID Integer;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True

    End Function

    Private Function EnsureCV_HomeEmbeddedLinkExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean

        'to check if the database contains "HomeEmbeddedLink" column
        Dim testSql As String = "SELECT HomeEmbeddedLink FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function AddCV_HomeEmbeddedLinkColumn(ByVal dbConn As OleDbConnection) As Boolean

        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN HomeEmbeddedLink VarChar;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True

    End Function

    Private Function EnsureCV_HomeStatusExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        'to check if the database contains "HomeStatus" column
        Dim testSql As String = "SELECT HomeStatus FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function AddCV_HomeStatusColumn(ByVal dbConn As OleDbConnection) As Boolean

        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN HomeStatus Integer;")
        ' Sets existing videos to 0, giving them a status value instead of NULL.
        sqlList.Add("UPDATE CV_Videos SET HomeStatus = 0 WHERE HomeStatus IS NULL;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True

    End Function

    Private Function EnsureCV_HomeStatusCategoryExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        'to check if the database contains "HomeStatus" column for CV_Categories
        Dim testSql As String = "SELECT HomeStatus FROM CV_Categories;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function AddCV_HomeStatusCategoryColumn(ByVal dbConn As OleDbConnection) As Boolean

        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Categories ADD COLUMN HomeStatus Integer;")
        ' The same back-fill to 0 as for CV_Videos, applied here to existing categories.
        sqlList.Add("UPDATE CV_Categories SET HomeStatus = 0 WHERE HomeStatus IS NULL;")


        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns True when the scan, and any write, completes, and False when any exception other
    ''' than a thread abort is caught.
    ''' </summary>
    Private Function AddSubtitleFileEntries() As Boolean
        ServerLog.Log("Checking for existing subtitle files")
        Dim result As Boolean
        Dim cv As FenviNor.ElvaRiaVideo = Nothing
        Dim db As FenviNor.Database = Nothing
        Try

            cv = New FenviNor.ElvaRiaVideo
            ' The typed DataSet is filled for the chapter table only, so constraints are switched
            ' off to keep the fill from being checked against the tables left empty.
            cv.EnforceConstraints = False
            Dim cvVideo As DataSet = cv
            db = New FenviNor.Database(PathUtil.DatabaseFilePath)
            ' The inner joins drop chapters whose video or category row is missing, so those
            ' chapters are never marked even when a file exists.
            Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_VideoChapters c WHERE a.ID=b.CategoryID AND b.ID=c.VideoID AND c.SubtitleAvailable=0; "
            db.Fill(cvVideo, cv.CV_VideoChapters.TableName, sql)
            Dim foundSubtitleFile As Boolean = False
            ' Trimming the trailing separator avoids a doubled backslash. For example, "C:\App\"
            ' becomes "C:\App", and chapter ID 42 is then looked up as "C:\App\Subtitles\42.srt".
            Dim subtitleDirPath As String = PathUtil.BinaryDirPath.TrimEnd(Path.DirectorySeparatorChar)
            For Each row As FenviNor.ElvaRiaVideo.CV_VideoChaptersRow In cv.CV_VideoChapters.Rows
                If File.Exists(String.Format("{0}\Subtitles\{1}.srt", subtitleDirPath, row.ID)) AndAlso row.SubtitleAvailable <= 0 Then
                    row.SubtitleAvailable = 1
                    foundSubtitleFile = True
                End If
            Next
            ' Writes back only when at least one row was changed, so a scan that finds no files
            ' leaves the database untouched.
            If (foundSubtitleFile) Then
                db.Update(cvVideo, cv.CV_VideoChapters.TableName)
            End If
            result = True
        Catch ex As ThreadAbortException
            ' Rethrows a thread abort so that the general Catch below does not turn it into a
            ' False result.
            Throw ex
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
            result = False
        Finally
            ' Each object is disposed only if it was created, because the Try can fail before
            ' either New completes.
            If Not db Is Nothing Then
                db.Dispose()
            End If
            If Not cv Is Nothing Then
                cv.Dispose()
            End If
        End Try

        Return result
    End Function
#End Region

End Class
