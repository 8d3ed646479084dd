Imports System.Data.OleDb

Friend Class CV15DBUpgrade

    Sub New()

    End Sub

    ''' <summary>
    ''' Returns False when a step throws, and the failure is written to the console and the server log. One
    ''' connection is opened, shared by every step, and closed in Finally whether or not a step
    ''' fails.
    ''' </summary>
    Function StartUpgrade() As Boolean
        ServerLog.Log("Upgrading ElvaRia Publisher database to Version 1.5")
        Dim db As New Database()
        ' The connection is created outside the Try but opened inside it, so a failure to open is
        ' caught like any step failure and still reaches conn.Close in Finally.
        Dim conn = db.GetConnection()
        Try
            conn.Open()
            ' Each block is an independent probe-then-add pair. The Boolean results of the add
            ' methods are never read, so any step that completes without throwing lets the
            ' sequence move on to the next check.
            If EnsurePermissionValueExistsInCategories(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_Categories")
                AddPermissionValueColumnToCategories(conn)
            End If
            If EnsurePermissionValueExistsInVideos(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_Videos")
                AddPermissionValueColumnToVideos(conn)
            End If
            If EnsurePermissionValueExistsInVideoChapters(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_VideoChapters")
                AddPermissionValueColumnToVideoChapters(conn)
            End If

            If EnsurePermissionValueExistsInAudioChapters(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_AudioChapters")
                AddPermissionValueColumnToAudioChapters(conn)
            End If

            If EnsurePermissionValueExistsInImageFiles(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_ImageFiles")
                AddPermissionValueColumnToImageFiles(conn)
            End If

            If EnsurePermissionValueExistsInLearningObjectFiles(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_LearningObjectFiles")
                AddPermissionValueColumnToLearningObjectFiles(conn)
            End If

            If EnsurePermissionValueExistsInResources(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_Resources")
                AddPermissionValueColumnToResources(conn)
            End If

            If EnsurePermissionValueExistsInLessons(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_Lessons")
                AddPermissionValueColumnToLessons(conn)
            End If

            If EnsurePermissionValueExistsInLessonCategories(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_LessonCategories")
                AddPermissionValueColumnToLessonCategories(conn)
            End If

            If EnsureSourceURLExistsInVideos(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_Videos")
                AddSourceURLColumnToVideos(conn)
            End If

            If EnsureCopyrightNoticeExistsInVideos(conn) = False Then
                Console.WriteLine("The required ElvaRia 1.5 attributes do not exist in CV_Videos")
                AddCopyrightNoticeColumnToVideos(conn)
            End If

            ' CV_AccessGroup is created before CV_AccessGroupEntity, whose AccessGroupID column
            ' holds a group ID. No foreign key is declared, so neither CREATE depends on the other
            ' succeeding.
            If EnsureCV_AccessGroupExistsInDatabase(conn) = False Then
                Console.WriteLine("CV_AccessGroup does not exist in the database")
                AddCV_AccessGroupToDatabase(conn)
            End If

            If EnsureCV_AccessGroupEntityExistsInDatabase(conn) = False Then
                Console.WriteLine("CV_AccessGroupEntity does not exist in the database")
                AddCV_AccessGroupEntityToDatabase(conn)
            End If

            ' Seed rows are inserted only in the same run that creates the table. A later run that
            ' finds CV_AccessRatings present therefore never adds a second set of ratings, even if
            ' the table is empty.
            If EnsureCV_AccessRatingsExistsInDatabase(conn) = False Then
                Console.WriteLine("CV_AccessRatings does not exist in the database")
                AddCV_AccessRatingsToDatabase(conn)
                ' This inner Try logs and swallows any exception from seeding. The podcast table
                ' step still runs, and StartUpgrade can still return True while the ratings table
                ' is empty or only partly filled.
                Try
                    AddCV_AccessRatingValuesToDatabase(conn)
                Catch ex As Exception
                    ServerLog.Log("addCV_AccessRatingValuesToDatabase error: " + ex.Message)
                End Try
            End If

            If EnsureCV_PodcastEpisodesExistsInDatabase(conn) = False Then
                Console.WriteLine("CV_PodcastEpisodes does not exist in the database")
                AddCV_PodcastEpisodesToDatabase(conn)
            End If

        Catch ex As Exception
            ' Any exception that escapes a step lands here, and every later step is skipped.
            ' Nothing in this method wraps the steps in a transaction, so steps that were already
            ' applied remain in the database.
            Console.WriteLine(ex.ToString)
            ServerLog.Log("CV15DBUpgrade error: " + ex.Message)
            ' The Finally block still closes the connection before this False reaches the caller.
            Return False
        Finally
            ' Close runs on every path, including a failed conn.Open, because the Try begins
            ' before the open.
            conn.Close()
        End Try

        ' This point is reached when no step threw, including the case where every probe found its
        ' item and nothing was added.
        Return True
    End Function

    ''' <summary>
    ''' Every column probe follows this pattern: it selects the column and treats a helper result of
    ''' zero or more as proof that the column exists. The column name here must match the one added
    ''' by the paired ALTER, or the column would be added on every run.
    ''' </summary>
    Private Function EnsurePermissionValueExistsInCategories(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_Categories;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    ''' <summary>
    ''' Each PermissionValue add method runs the same two statements against a different table and
    ''' returns True whatever the helper reports. A thrown exception propagates to StartUpgrade's
    ''' outer Catch.
    ''' </summary>
    Private Function AddPermissionValueColumnToCategories(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        ' The column is declared NOT NULL, and its INT default is given as the quoted literal '0'.
        ' The same form is repeated for every PermissionValue column in this class.
        sqlList.Add("ALTER TABLE CV_Categories ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        ' This UPDATE runs after the ALTER and sets any row still holding NULL to 0. Either way,
        ' existing rows end with PermissionValue 0.
        sqlList.Add("UPDATE CV_Categories SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        ' The helper results from the loop above are not examined, so the return value carries no
        ' information about whether the SQL succeeded.
        Return True
    End Function

    Private Function EnsurePermissionValueExistsInVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_Videos;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_Videos SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsurePermissionValueExistsInVideoChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_VideoChapters;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToVideoChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_VideoChapters ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_VideoChapters SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsurePermissionValueExistsInAudioChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_AudioChapters;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToAudioChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_AudioChapters ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_AudioChapters SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsurePermissionValueExistsInImageFiles(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_ImageFiles;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToImageFiles(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_ImageFiles ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_ImageFiles SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsurePermissionValueExistsInLearningObjectFiles(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_LearningObjectFiles;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToLearningObjectFiles(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_LearningObjectFiles ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_LearningObjectFiles SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsurePermissionValueExistsInResources(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_Resources;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToResources(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Resources ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_Resources SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsurePermissionValueExistsInLessons(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_Lessons;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToLessons(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Lessons ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_Lessons SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsurePermissionValueExistsInLessonCategories(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT PermissionValue FROM CV_LessonCategories;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddPermissionValueColumnToLessonCategories(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_LessonCategories ADD COLUMN PermissionValue INT NOT NULL DEFAULT '0';")
        sqlList.Add("UPDATE CV_LessonCategories SET PermissionValue=0 WHERE PermissionValue IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    ''' <summary>
    ''' SourceURL gets its own probe rather than sharing the PermissionValue probe for CV_Videos.
    ''' Each column on that table is therefore added or skipped on its own.
    ''' </summary>
    Private Function EnsureSourceURLExistsInVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT SourceURL FROM CV_Videos;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddSourceURLColumnToVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        ' The column is TEXT with an empty-string default. The UPDATE below turns any NULLs into
        ' '', so readers of existing rows get '' rather than NULL.
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN SourceURL TEXT NOT NULL DEFAULT '';")
        sqlList.Add("UPDATE CV_Videos SET SourceURL='' WHERE SourceURL IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsureCopyrightNoticeExistsInVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT CopyrightNotice FROM CV_Videos;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddCopyrightNoticeColumnToVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN CopyrightNotice TEXT NOT NULL DEFAULT '';")
        sqlList.Add("UPDATE CV_Videos SET CopyrightNotice='' WHERE CopyrightNotice IS NULL;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Table probes select every column. Any result of zero or more counts as "table exists",
    ''' whatever its columns are.
    ''' </summary>
    Private Function EnsureCV_AccessGroupExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        ' Because the probe checks only that the table exists, a table that is present with a
        ' different layout is left unchanged, and no missing columns are added to it.
        Dim testQuery = "SELECT * FROM CV_AccessGroup;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddCV_AccessGroupToDatabase(ByVal dbConn As OleDbConnection) As Boolean
        ' With IDENTITY (1, 1), IDs start at 1 and increase by 1. AccessValue defaults to 0 and
        ' AccessGroupName to an empty string of up to 255 characters.
        Dim createTableQuery = "CREATE TABLE CV_AccessGroup (ID Integer IDENTITY (1, 1) PRIMARY KEY, AccessValue INT NOT NULL DEFAULT '0', AccessGroupName VARCHAR(255) NOT NULL DEFAULT '');"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, createTableQuery) >= 0
    End Function

    Private Function EnsureCV_AccessGroupEntityExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT * FROM CV_AccessGroupEntity;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddCV_AccessGroupEntityToDatabase(ByVal dbConn As OleDbConnection) As Boolean
        ' DNIdentifier and Name are nullable TEXT columns with no default. AccessGroupID is NOT
        ' NULL with default 0, so an entity inserted without a group gets 0.
        Dim createTableQuery = "CREATE TABLE CV_AccessGroupEntity (ID INT IDENTITY (1, 1) PRIMARY KEY, DNIdentifier TEXT, Name TEXT, AccessGroupID INT NOT NULL DEFAULT '0');"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, createTableQuery) >= 0
    End Function

    Private Function EnsureCV_AccessRatingsExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT * FROM CV_AccessRatings;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddCV_AccessRatingsToDatabase(ByVal dbConn As OleDbConnection) As Boolean
        ' The table uses the same PermissionValue shape as the content tables: an INT that is NOT
        ' NULL with default 0. Title holds up to 255 characters.
        Dim createTableQuery = "CREATE TABLE CV_AccessRatings (ID INT IDENTITY (1, 1) PRIMARY KEY, Title VARCHAR(255) NOT NULL DEFAULT '', PermissionValue INT NOT NULL DEFAULT '0');"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, createTableQuery) >= 0
    End Function

    ''' <summary>
    ''' Inserts the fixed rating titles into the newly created table. It is called only from the
    ''' inner Try in StartUpgrade, so any exception it throws is logged there.
    ''' </summary>
    Private Function AddCV_AccessRatingValuesToDatabase(ByVal dbConn As OleDbConnection) As Boolean
        ' The seven titles are inserted in array order, with the loop running i from 0 to 6. On a
        ' fresh IDENTITY (1, 1) table where every insert succeeds, "E" gets ID 1 and "Unrated"
        ' gets ID 7.
        Dim accessRatingsList As String() = {"E", "G", "PG", "M", "MA", "R", "Unrated"}
        For i As Integer = 0 To (accessRatingsList.Length - 1)
            Dim newRating As String = accessRatingsList(i)
            ' The titles are fixed literals that contain no quote characters, so for "PG" the text
            ' becomes INSERT INTO CV_AccessRatings (Title, PermissionValue) VALUES ('PG', 0).
            ' Every rating starts with PermissionValue 0.
            Dim insertRatingQuery = "INSERT INTO CV_AccessRatings (Title, PermissionValue) VALUES ('" & newRating & "', 0)"
            ' A negative result from one insert does not stop the loop. A thrown exception ends
            ' the loop and leaves only the earlier titles in the table.
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, insertRatingQuery)
        Next
        ' The method returns True whenever the loop finishes, without checking how many inserts
        ' succeeded.
        Return True
    End Function

    Private Function EnsureCV_PodcastEpisodesExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT * FROM CV_PodcastEpisodes;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddCV_PodcastEpisodesToDatabase(ByVal dbConn As OleDbConnection) As Boolean
        ' PublishDate is stored as a 10-character string, and its default '0000-00-00' fills
        ' exactly those ten characters in YYYY-MM-DD shape. VideoID, Enabled, Status and
        ' PermissionValue all default to 0, while SourceURL, Title and Description may be NULL.
        Dim createTableQuery = "CREATE TABLE CV_PodcastEpisodes (ID Integer IDENTITY (1, 1) PRIMARY KEY, VideoID INT NOT NULL DEFAULT '0', SourceURL TEXT, Title VARCHAR(255), PublishDate VARCHAR(10) NOT NULL DEFAULT '0000-00-00', Description TEXT, Enabled INT NOT NULL DEFAULT '0', Status INT NOT NULL DEFAULT '0', PermissionValue INT NOT NULL DEFAULT '0');"
        ' The return value is true when the helper reports zero or more for the CREATE, but
        ' StartUpgrade ignores it. Only a thrown exception affects whether the upgrade as a whole
        ' reports failure.
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, createTableQuery) >= 0
    End Function

End Class
