' Brings an OleDb database up to the 1.4 schema by probing for each expected table or column set
' and creating it only when the probe fails. StartUpgrade opens one connection and passes it to
' every probe and Add routine in a fixed sequence, then closes it in the Finally block. Each probe
' sends a query through DbUpgradeUtilities.ExecuteNonQueryUnsafe and treats a result of zero or
' more as proof that the object is there. Each Add routine sends its DDL, and for CV_Videos the
' follow-up UPDATEs, through the same helper. Because every step checks before it changes
' anything, running the upgrade again passes over objects whose probe succeeds.
Imports ElvaRia.Upload.Components

Class CV14DBUpgrade

    ''' <summary>
    ''' The Booleans returned by the Add routines are not read here, so the result depends only on
    ''' whether an exception reached the Catch.
    ''' </summary>
    Public Function StartUpgrade() As Boolean
        ServerLog.Log("Upgrading ElvaRia Publisher database to Version 1.4")

        ' The Database instance only supplies the connection and is not used after GetConnection.
        Dim ElvaRiaDatabase As New Database
        Dim dbConn As OleDb.OleDbConnection = ElvaRiaDatabase.GetConnection
        Try
            ' Open has to succeed before any probe runs, because every helper below receives this
            ' same connection and expects it to be open already.
            dbConn.Open()

            ' Required fields in CV_Videos
            If ensureObjectTypeIDExistsInVideos(dbConn) = False Then
                Console.WriteLine("The required ElvaRia 1.4 attributes do not exist in CV_Videos")
                ' If the probe fails on any one of its five columns, the full column script runs,
                ' including ALTER statements for columns that may already exist.
                AddObjectTypeIDColumnToVideos(dbConn)
            End If

            ' The eight table checks do not depend on each other or on the CV_Videos step. Their
            ' order only sets the order of messages and of creation. They share a single Try, so
            ' an exception in one skips all the ones after it.
            If EnsureCV_CategoryLinksExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_CategoryLinks does not exist in the database")
                AddCV_CategoryLinksToDatabase(dbConn)
            End If

            If EnsureCV_AudioChaptersExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_AudioChapters does not exist in the database")
                AddCV_AudioChaptersToDatabase(dbConn)
            End If

            If EnsureCV_ImageFilesExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_ImageFiles does not exist in the database")
                AddCV_ImageFilesToDatabase(dbConn)
            End If

            If EnsureCV_LearningObjectFilesExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_LearningObjectFiles does not exist in the database")
                AddCV_LearningObjectFilesToDatabase(dbConn)
            End If

            If EnsureCV_ObjectStrandsExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_ObjectStrands does not exist in the database")
                AddCV_ObjectStrandsToDatabase(dbConn)
            End If

            If EnsureCV_ObjectTopicsExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_ObjectTopics does not exist in the database")
                AddCV_ObjectTopicsToDatabase(dbConn)
            End If

            If EnsureCV_StrandsExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_Strands does not exist in the database")
                AddCV_StrandsToDatabase(dbConn)
            End If

            If EnsureCV_TopicsExistsInDatabase(dbConn) = False Then
                Console.WriteLine("CV_Topics does not exist in the database")
                AddCV_TopicsToDatabase(dbConn)
            End If

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return False
        Finally
            ' This runs on the normal path and also after the Catch returns False, so the
            ' connection is closed before the caller sees either result.
            dbConn.Close()
        End Try

        ' After a caught exception the function returns False. Failures show up only on the console.
        Return True
    End Function

    ''' <summary>
    ''' Selecting all five new columns in one statement makes the probe fail if any single one is
    ''' missing. The WHERE clause narrows the rows but has no effect on whether the columns resolve.
    ''' </summary>
    Private Function ensureObjectTypeIDExistsInVideos(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        Dim cmdQuery As String = "SELECT ObjectTypeID, Publisher, Source, IntendedAudienceValue, AudienceRatingID FROM CV_Videos WHERE ObjectTypeID = 1;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0
    End Function

    ''' <summary>
    ''' Each new column is added with ALTER and then filled with an UPDATE for rows still NULL.
    ''' Existing columns are switched to NOT NULL with a default, each followed by its matching
    ''' UPDATE. For example, on a table that has ObjectTypeID but lacks Publisher, the probe fails
    ''' and the first ALTER is sent again. The loop still goes on to add Publisher, because no
    ''' result is checked.
    ''' </summary>
    Private Function AddObjectTypeIDColumnToVideos(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        Dim upgradeStatements As New List(Of String)()

        upgradeStatements.Add("ALTER TABLE CV_Videos ADD COLUMN ObjectTypeID INT NOT NULL DEFAULT '1';")
        upgradeStatements.Add("UPDATE CV_Videos SET ObjectTypeID=1 WHERE ObjectTypeID IS NULL;")

        ' ADD extra objectTypeID fields
        upgradeStatements.Add("ALTER TABLE CV_Videos ADD COLUMN Publisher VARCHAR(255) NOT NULL DEFAULT '';")
        upgradeStatements.Add("UPDATE CV_Videos SET Publisher = '' WHERE Publisher IS NULL;")
        ' Unlike the other added columns, Source is TEXT with no NOT NULL or default, so only the
        ' following UPDATE gives existing rows a value.
        upgradeStatements.Add("ALTER TABLE CV_Videos ADD COLUMN Source TEXT;")
        upgradeStatements.Add("UPDATE CV_Videos SET Source = '' WHERE Source IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ADD COLUMN IntendedAudienceValue INT NOT NULL DEFAULT '0';")
        upgradeStatements.Add("UPDATE CV_Videos SET IntendedAudienceValue = 0 WHERE IntendedAudienceValue IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ADD COLUMN AudienceRatingID INT NOT NULL DEFAULT '0';")
        upgradeStatements.Add("UPDATE CV_Videos SET AudienceRatingID = 0 WHERE AudienceRatingID IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ALTER COLUMN LocationRef INT NOT NULL DEFAULT '0';")
        upgradeStatements.Add("UPDATE CV_Videos SET LocationRef = 0 WHERE LocationRef IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ALTER COLUMN VideoTitle VARCHAR(255) NOT NULL DEFAULT '';")
        upgradeStatements.Add("UPDATE CV_Videos SET VideoTitle = '' WHERE VideoTitle IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ALTER COLUMN Duration VARCHAR(50) NOT NULL DEFAULT '';")
        upgradeStatements.Add("UPDATE CV_Videos SET Duration = '' WHERE Duration IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ALTER COLUMN ProdYear VARCHAR(20) NOT NULL DEFAULT '';")
        upgradeStatements.Add("UPDATE CV_Videos SET ProdYear = '' WHERE ProdYear IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ALTER COLUMN Producer VARCHAR(255) NOT NULL DEFAULT '';")
        upgradeStatements.Add("UPDATE CV_Videos SET Producer = '' WHERE Producer IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ALTER COLUMN ItemCode VARCHAR(50) NOT NULL DEFAULT '';")
        upgradeStatements.Add("UPDATE CV_Videos SET ItemCode = '' WHERE ItemCode IS NULL;")
        upgradeStatements.Add("ALTER TABLE CV_Videos ALTER COLUMN GradeLevel VARCHAR(50) NOT NULL DEFAULT '';")
        upgradeStatements.Add("UPDATE CV_Videos SET GradeLevel = '' WHERE GradeLevel IS NULL;")

        ' Every statement is sent in list order whatever the earlier results were, so a statement
        ' the database rejects does not stop the later ones.
        For Each upgradeStatement As String In upgradeStatements
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, upgradeStatement)
        Next

        ' True is returned whenever the loop completes, whatever the database did with each
        ' statement.
        Return True
    End Function

    ''' <summary>
    ''' Probes both the CV_LessonContent table and its ObjectOrder column in one statement, using
    ''' the same zero-or-more rule as the other probes.
    ''' </summary>
    Private Function EnsureObjectOrderExistsInLessonContent(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_LessonContent WHERE ObjectOrder = 1;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddObjectOrderColumnToLessonContent(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "ALTER TABLE CV_LessonContent ADD COLUMN ObjectOrder INT;"

        ' The UPDATE runs only when the ALTER's result is zero or more. Otherwise False is
        ' returned and no data is touched.
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0 Then
            ' With no WHERE clause, this sets ObjectOrder to 1 on every existing row, which the
            ' freshly added nullable column would otherwise leave NULL.
            cmdQuery = "UPDATE CV_LessonContent SET ObjectOrder=1;"
            Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Selects the whole table only to see whether it resolves. An empty table still passes,
    ''' because only a negative result counts as missing.
    ''' </summary>
    Private Function EnsureCV_CategoryLinksExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_CategoryLinks;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_CategoryLinksToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' ID is an identity seeded at 1 and stepping by 1, so the first row gets 1 and the second
        ' gets 2. CategoryID and ObjectID are plain integers with no constraint tying them to
        ' other tables.
        cmdQuery = "CREATE TABLE CV_CategoryLinks (ID Integer IDENTITY (1, 1) PRIMARY KEY, CategoryID Integer, ObjectID Integer);"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function


    Private Function EnsureCV_AudioChaptersExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_AudioChapters;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_AudioChaptersToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' Every column except ID and AudioID is NOT NULL with a default. An insert that names only
        ' AudioID therefore gets ChapterNumber 1, ChapterTime 0, FileSize 0 and FileStatus 0, and
        ' ChapterTitle defaults to a single space.
        cmdQuery = "CREATE TABLE CV_AudioChapters (ID INT IDENTITY (1, 1) PRIMARY KEY, AudioID Integer, ChapterNumber INT NOT NULL DEFAULT '1', ChapterTime INT NOT NULL DEFAULT '0', ChapterTitle VARCHAR(255) NOT NULL DEFAULT ' ', FileExtension VARCHAR(50) NOT NULL DEFAULT '', FileSize INT NOT NULL DEFAULT '0', FileStatus INT NOT NULL DEFAULT '0');"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function EnsureCV_ImageFilesExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_ImageFiles;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_ImageFilesToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' Unlike CV_AudioChapters, no column here has NOT NULL or a default, so an insert that
        ' leaves out ImageTitle, Rotate or the others stores NULL in those columns.
        cmdQuery = "CREATE TABLE CV_ImageFiles (ID Integer IDENTITY (1, 1) PRIMARY KEY, ImageID Integer, ImageNumber Integer, ImageTitle VARCHAR(255), FileExtension VARCHAR(50), FileSize Integer, FileStatus Integer, Rotate Integer);"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function EnsureCV_LearningObjectsExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_LearningObjects;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function addCV_LearningObjectsToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' The descriptive columns are all VARCHAR(255), wider than the VARCHAR(20) and VARCHAR(50)
        ' that the CV_Videos script gives ProdYear, ItemCode and GradeLevel.
        cmdQuery = "CREATE TABLE CV_LearningObjects (ID Integer IDENTITY (1, 1) PRIMARY KEY, CategoryID Integer, LearningObjectTitle VARCHAR(255), CoverImageFile VARCHAR(255), ProdYear VARCHAR(255), Producer VARCHAR(255), ItemCode VARCHAR(255), GradeLevel VARCHAR(255), Distributor VARCHAR(255), Description TEXT, FileSize Integer, FileExtension VARCHAR(50), EntryPoint VARCHAR(255));"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function EnsureCV_LearningObjectFilesExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_LearningObjectFiles;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_LearningObjectFilesToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' LearningObjectID and VersionID are plain integers. No key constraint links these rows to
        ' CV_LearningObjects, so matching rows depends on the code that inserts them.
        cmdQuery = "CREATE TABLE CV_LearningObjectFiles (ID Integer IDENTITY (1, 1) PRIMARY KEY, LearningObjectID Integer, FileExtension VARCHAR(50), FileSize Integer, FileStatus Integer, EntryPoint VARCHAR(255), LORAXID VARCHAR(255), VersionID Integer);"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function EnsureCV_ObjectStrandsExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_ObjectStrands;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_ObjectStrandsToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' Each row pairs an ObjectID with a StrandID, and nothing in the DDL stops the same pair
        ' from being inserted more than once.
        cmdQuery = "CREATE TABLE CV_ObjectStrands (ID Integer IDENTITY (1, 1) PRIMARY KEY, ObjectID Integer, StrandID Integer);"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function EnsureCV_ObjectTopicsExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_ObjectTopics;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_ObjectTopicsToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' Like CV_ObjectStrands, this holds ObjectID and TopicID pairs with no uniqueness rule, so
        ' duplicate links are accepted.
        cmdQuery = "CREATE TABLE CV_ObjectTopics (ID Integer IDENTITY (1, 1) PRIMARY KEY, ObjectID Integer, TopicID Integer);"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function EnsureCV_StrandsExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_Strands;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_StrandsToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' Definition is TEXT while the other columns are VARCHAR(255). CV_Topics below has the
        ' same Title and Source columns but no CategoryTitle or Definition.
        cmdQuery = "CREATE TABLE CV_Strands (ID Integer IDENTITY (1, 1) PRIMARY KEY, Title VARCHAR(255), CategoryTitle VARCHAR(255), Definition TEXT, Source VARCHAR(255));"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function EnsureCV_TopicsExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String = "SELECT * FROM CV_Topics;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

    Private Function AddCV_TopicsToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        Dim cmdQuery As String
        ' As with every table here, creation succeeds only when the probe above failed, so an
        ' existing CV_Topics is left unchanged.
        cmdQuery = "CREATE TABLE CV_Topics (ID Integer IDENTITY (1, 1) PRIMARY KEY, Title VARCHAR(255), Source VARCHAR(255));"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, cmdQuery) >= 0

    End Function

End Class
