Option Explicit On
Option Strict On
''' <summary>
''' Adds the Series, Tags and TagMaps tables and the BroadcastDateTime and SeriesID columns on
''' CV_Videos. It also changes LocationRef to Double.
''' </summary>
Class CV17DBUpgrade

    Public Sub New()

    End Sub

#Region " Public Sub-routine "

    ''' <summary>
    ''' Missing tables and columns are reported to the console, not to the server log. Only the
    ''' LocationRef change is written to ServerLog. The function returns False when a step throws.
    ''' </summary>
    Public Function StartUpgrade() As Boolean

        ServerLog.Log("Upgrading ElvaRia Publisher database to Version 1.7.0")

        Dim dbobj As New Database
        Dim tempDBConn As OleDb.OleDbConnection = dbobj.GetConnection

        Try
            tempDBConn.Open()

            'Series table
            If Not EnsureCV_SeriesExistsInDatabase(tempDBConn) Then
                Console.WriteLine("CV_Series does not exist in the database")
                AddCV_SeriesToDatabase(tempDBConn)
            End If

            'Tags table
            If Not EnsureCV_TagsExistsInDatabase(tempDBConn) Then
                Console.WriteLine("CV_Tags does not exist in the database")
                AddCV_TagsToDatabase(tempDBConn)
            End If

            'Tag mapping table
            If Not EnsureCV_TagMapsExistsInDatabase(tempDBConn) Then
                Console.WriteLine("CV_TagMaps does not exist in the database")
                AddCV_TagMapsToDatabase(tempDBConn)
            End If

            'Add the BroadcastDateTime column
            If Not EnsureBroadcastDateTimeExistsInVideos(tempDBConn) Then
                Console.WriteLine("The required BroadcastDateTime attribute does not exist in CV_Videos")
                AddBroadcastDateTimeColumnToVideos(tempDBConn)
            End If

            'Add the SeriesID column
            If Not EnsureSeriesIDExistsInVideos(tempDBConn) Then
                Console.WriteLine("The required SeriesID attribute does not exist in CV_Videos")
                AddSeriesIDColumnToVideos(tempDBConn)
            End If

            'PodCast update: alter the LocationRef from Integer to Double
            If Not IsLocationRefTypeDouble(tempDBConn) Then
                ServerLog.Log("LocationRef column needs to alter its data type to Double.")
                EnsureLocationRefIsDouble(tempDBConn)
            End If

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return False
        Finally
            tempDBConn.Close()
        End Try

        Return True

    End Function

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Like the column probes, any failure of this SELECT is taken to mean the table is missing.
    ''' </summary>
    Private Function EnsureCV_SeriesExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean

        'to check cv series table
        Dim testSql As String = "SELECT * FROM CV_Series;"

        'If the database does not return error on retrieving series information, 
        'then IT MEANS the "Series" table exists in the database
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        'Otherwise, there is no series table in the system.
        Return False

    End Function

    'Add a series table into the current database
    Private Function AddCV_SeriesToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        ' IDENTITY (1, 1) numbers the series 1, 2, 3 and so on. The title defaults to a single
        ' space.
        Dim sql As String = "CREATE TABLE CV_Series (ID INT IDENTITY (1, 1) PRIMARY KEY, SeriesTitle VARCHAR(255) NOT NULL DEFAULT ' ');"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    Private Function EnsureCV_TagsExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        'to check cv tags table
        Dim testSql As String = "SELECT * FROM CV_Tags;"

        'If the database does not return error on retrieving tag information, 
        'then IT MEANS the "Tags" table exists in the database
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        'Otherwise, there is no tags table in the system.
        Return False
    End Function


    'Add a tags table into the current database
    Private Function AddCV_TagsToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        Dim sql As String = "CREATE TABLE CV_Tags (ID INT IDENTITY (1, 1) PRIMARY KEY, TagTitle VARCHAR(255) NOT NULL DEFAULT ' ');"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    Private Function EnsureCV_TagMapsExistsInDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        'to check cv tag maps table
        Dim testSql As String = "SELECT * FROM CV_TagMaps;"

        'If the database does not return error on retrieving tag map information, 
        'then IT MEANS the "TagMaps" table exists in the database
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        'Otherwise, there is no tag maps table in the system.
        Return False
    End Function


    'Add a tag maps table into the current database
    Private Function AddCV_TagMapsToDatabase(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        ' TagMaps links TagID to VideoID. No foreign keys are declared, so the database does not
        ' check that either ID exists.
        Dim sql As String = "CREATE TABLE CV_TagMaps (ID INT IDENTITY (1, 1) PRIMARY KEY, TagID INT, VideoID INT);"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function EnsureBroadcastDateTimeExistsInVideos(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        'to check if the database contains "BroadcastDateTime" for the CV_Videos table
        Dim testSql As String = "SELECT BroadcastDateTime FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function AddBroadcastDateTimeColumnToVideos(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN BroadcastDateTime DATETIME;")

        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

    Private Function EnsureSeriesIDExistsInVideos(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        'to check if the database contains "SeriesID" for the CV_Videos table
        Dim testSql As String = "SELECT SeriesID FROM CV_Videos;"

        'If the database does not return error then 
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testSql) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Function AddSeriesIDColumnToVideos(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        ' Under Option Strict, the For Each loop casts each ArrayList element to String.
        Dim sqlList As New ArrayList()
        sqlList.Add("ALTER TABLE CV_Videos ADD COLUMN SeriesID INT;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next
        Return True
    End Function

    Private Function EnsureLocationRefIsDouble(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        ' The type is changed in place. Every 32-bit integer value fits exactly in a Double, so
        ' existing values are kept.
        Dim sql As String = "ALTER TABLE CV_Videos ALTER COLUMN LocationRef Double"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The comparison ignores case, so "double" and "DOUBLE" both count as already converted.
    ''' </summary>
    Private Function IsLocationRefTypeDouble(ByVal dbConn As OleDb.OleDbConnection) As Boolean
        Return String.Compare(FenviNor.DbUtilities.GetColumnDataType(dbConn.ConnectionString(), "CV_Videos", "LocationRef"), "Double", True) = 0
    End Function

#End Region

End Class
