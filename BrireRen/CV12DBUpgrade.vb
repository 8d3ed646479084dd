' Runs three probe-then-create steps for lesson categories and resource ordering on one connection
' that StartUpgrade opens and closes. A SELECT that filters on the column or table decides whether
' the ALTER or CREATE runs: a non-negative result from DbUpgradeUtilities.ExecuteNonQueryUnsafe
' means it is already there.
Imports System.Data.OleDb
Imports ElvaRia.Data.Local


''' <summary>
''' Adds the lesson category table and columns. Errors are only logged, and StartUpgrade returns
''' False after one.
''' </summary>
Class CV12DBUpgrade

    ''' <summary>
    ''' The Add and Create results are not checked, so only an exception produces False; one example
    ''' is Open on a Nothing connection when the database file is missing. The Finally closes the
    ''' connection on every path.
    ''' </summary>
    Public Function StartUpgrade() As Boolean

        Dim db As New Database
        Dim dbConn As OleDbConnection = db.GetConnection

        Try
            dbConn.Open()

            If Not EnsureCategoryIDExistsInLessons(dbConn) Then
                Console.WriteLine("Protected does not exist in CV_Videos")
                AddCategoryIDColumnToLessons(dbConn)
            End If

            If Not EnsureLessonCategoriesTableExists(dbConn) Then
                Console.WriteLine("CV_LessonCategories does not exist in CVDB.mdb")
                CreateLessonCategoriesTable(dbConn)
            End If

            If Not EnsureResourceOrderExistsInResources(dbConn) Then
                Console.WriteLine("ResourceOrder does not exist in CV_Resources")
                AddResourceOrderColumnToResources(dbConn)
            End If

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
            Return False

        Finally
            If dbConn IsNot Nothing Then
                dbConn.Close()
            End If
        End Try
        Return True

    End Function

    'in cvdb.mdb only
    Private Function EnsureCategoryIDExistsInLessons(ByVal dbConn As OleDbConnection) As Boolean
        Return True
    End Function

    Private Function AddCategoryIDColumnToLessons(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        strSql = "ALTER TABLE CV_Lessons ADD COLUMN CategoryID INT;"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0 Then

            ' Existing lessons get CategoryID 0, so no row keeps NULL. This runs only after the
            ' ALTER succeeds.
            strSql = "UPDATE CV_Lessons SET CategoryID=0;"
            Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
        Else
            Return False
        End If

    End Function


    'in cvdb.mdb only
    Private Function EnsureLessonCategoriesTableExists(ByVal dbConn As OleDbConnection) As Boolean
        ' A SELECT on the table's ID column acts as the check that the table exists. Only a
        ' negative result from the helper leads to CreateLessonCategoriesTable.
        Dim strSql As String = "SELECT * FROM CV_LessonCategories WHERE ID = 1;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    Private Function CreateLessonCategoriesTable(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        ' IDENTITY (1, 1) makes ID an auto-numbered key that starts at 1 and steps by 1. ParentID
        ' is a plain integer column.
        strSql = "CREATE TABLE CV_LessonCategories (ID Integer IDENTITY (1, 1) PRIMARY KEY, ParentID Integer, CategoryTitle VARCHAR(255));"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function


    'in cvdb.mdb only
    Private Function EnsureResourceOrderExistsInResources(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String = "SELECT * FROM CV_Resources WHERE ResourceOrder = 0;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    Private Function AddResourceOrderColumnToResources(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        strSql = "ALTER TABLE CV_Resources ADD COLUMN ResourceOrder Integer;"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0 Then

            ' Every existing resource starts at ResourceOrder 0 once the column exists.
            strSql = "UPDATE CV_Resources SET ResourceOrder=0;"
            Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
        Else
            Return False
        End If

    End Function

End Class
