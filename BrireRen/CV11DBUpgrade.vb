' Adds any missing columns to the CV_Videos, CV_VideoChapters and CV_Resources tables of the local
' library database, over one connection that StartUpgrade opens and closes. For each column, a
' probe method runs a SELECT that filters on that column, and a non-negative result from
' DbUpgradeUtilities.ExecuteNonQueryUnsafe means the column is present; otherwise an Add method
' runs ALTER TABLE and may then seed values. File size columns are filled from the lengths of
' files under LibraryInfo.BinaryDirPath. When a file size column already exists, only rows that
' are still NULL are filled. Every helper takes the already open connection, so each one must run
' inside StartUpgrade's Try block.
Imports System.Data.OleDb
Imports System.IO
Imports ElvaRia.Data.Local


Class CV11DBUpgrade

    ''' <summary>
    ''' Runs the probe-then-add pairs in a fixed order on one open connection. The results of the
    ''' Add methods are not checked, so a failed ALTER or UPDATE still ends in True. Only an
    ''' exception that escapes gives False, for example one thrown during a file size fill. When
    ''' GetConnection returns Nothing because the database file is missing, calling Open on Nothing
    ''' throws inside the Try, and the method returns False.
    ''' </summary>
    Public Function StartUpgrade() As Boolean

        Dim db As New Database
        Dim dbConn As OleDbConnection = db.GetConnection

        Try
            dbConn.Open()

            If Not EnsureProtectedExistsInChapters(dbConn) Then
                Console.WriteLine("Protected does not exist in CV_Videos")
                AddProtectedColumnToVideos(dbConn)
            End If

            If Not EnsureProtectedKeyExistsInChapters(dbConn) Then
                Console.WriteLine("ProtectedKey does not exist in CV_Videos")
                AddProtectedKeyColumnToVideos(dbConn)
            End If

            ' When FileSize is missing, the new column is filled for every chapter row. When it
            ' exists, only rows with a NULL FileSize are filled, so rows left empty by an earlier
            ' run get another try, such as rows whose file was missing then.
            If Not EnsureFileSizeExistsInChapters(dbConn) Then
                Console.WriteLine("FileSize does not exist in CV_VideoChapters")
                AddFileSizeColumnToChapters(dbConn)
            Else
                AddNewFileSizesToChapters(dbConn)
            End If

            If Not EnsureFileSizeExistsInResources(dbConn) Then
                Console.WriteLine("FileSize does not exist in CV_Resources")
                AddFileSizeColumnToResources(dbConn)
            Else
                AddNewFileSizesToResources(dbConn)
            End If

            If Not EnsureFileStatusExistsInChapters(dbConn) Then
                Console.WriteLine("FileStatus does not exist in CV_VideoChapters")
                AddFileStatusColumnToChapters(dbConn)
            End If

            If Not EnsureAttributesExistsInVideos(dbConn) Then
                Console.WriteLine("Attributes does not exist in CV_Videos")
                AddAttributesColumnToVideos(dbConn)
            End If

        Catch
            Return False
        Finally
            ' The Finally runs on both the True and the False path, so the connection is closed
            ' before either return. The Nothing check covers a missing database file.
            If dbConn IsNot Nothing Then
                dbConn.Close()
            End If
        End Try
        Return True

    End Function
    'in cvdb.mdb only
    Private Function EnsureProtectedExistsInChapters(ByVal dbConn As OleDbConnection) As Boolean
        ' The column is taken as present only when the helper returns zero or more for this
        ' SELECT. Any negative result sends StartUpgrade to the matching Add method.
        Dim strSql As String = "SELECT * FROM CV_Videos WHERE Protected = 0;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    Private Function AddProtectedColumnToVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        strSql = "ALTER TABLE CV_Videos ADD COLUMN Protected INT;"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0 Then

            ' Existing videos get 0, so no row keeps a NULL Protected value. This UPDATE runs only
            ' if the ALTER reported success.
            strSql = "UPDATE CV_Videos SET Protected=0;"
            Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
        Else
            Return False
        End If

    End Function


    'in cvdb.mdb only
    Private Function EnsureProtectedKeyExistsInChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String = "SELECT * FROM CV_Videos WHERE ProtectedKey = '';"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    Private Function AddProtectedKeyColumnToVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        ' The new ProtectedKey column is not seeded, so existing rows keep NULL.
        strSql = "ALTER TABLE CV_Videos ADD COLUMN ProtectedKey VARCHAR(255);"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function


    'In cvdb file only
    Private Function EnsureFileSizeExistsInChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String = "SELECT * FROM CV_VideoChapters WHERE FileSize = 0;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    'In cvdb file only
    Private Function EnsureFileSizeExistsInResources(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String = "SELECT * FROM CV_Resources WHERE FileSize = 0;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    'In cvdb file only
    Private Function EnsureFileStatusExistsInChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String = "SELECT * FROM CV_VideoChapters WHERE FileStatus = 0;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    'In cvdb file only
    Private Function EnsureAttributesExistsInVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String = "SELECT * FROM CV_Videos WHERE Attributes = 0;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

    'In cvdb file only
    Private Function AddFileSizeColumnToChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        strSql = "ALTER TABLE CV_VideoChapters ADD COLUMN FileSize INT;"
        ' The size fill runs only after the ALTER reports success, and its result becomes this
        ' method's result.
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0 Then
            Return InsertFileSizesInChaptersTable(dbConn)
        Else
            Return False
        End If

    End Function

    'In cvdb file only
    Private Function AddFileSizeColumnToResources(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        strSql = "ALTER TABLE CV_Resources ADD COLUMN FileSize INT;"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0 Then
            Return InsertFileSizesInResourcesTable(dbConn)
        Else
            Return False
        End If
    End Function

    'In cvdb file only
    Private Function AddFileStatusColumnToChapters(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String

        ' FileStatus is added without seeding any values, so existing chapter rows keep NULL.
        strSql = "ALTER TABLE CV_VideoChapters ADD COLUMN FileStatus INT;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0

    End Function

    'In cvdb file only
    Private Function AddAttributesColumnToVideos(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String
        strSql = "ALTER TABLE CV_Videos ADD COLUMN Attributes INT;"
        If DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0 Then
            Return InsertAttributesInVideosTable(dbConn)
        Else
            Return False
        End If
    End Function


    'In cvdb file only
    Private Function InsertFileSizesInChaptersTable(ByVal dbConn As OleDbConnection) As Boolean
        ' Loads every chapter row into memory. For each row, it looks for the file in the Files
        ' folder under LibraryInfo.BinaryDirPath, named by the row ID followed by its
        ' FileExtension value; for example, ID 42 with .avi gives 42.avi. Found files get FileSize
        ' set in kilobytes, and rows whose file is missing are left unchanged. Update results are
        ' ignored, and the method returns True unless an exception escapes.
        Dim strSql As String

        strSql = "SELECT * FROM CV_VideoChapters;"

        Dim ds As New DataSet
        Using cmd As New OleDbCommand(strSql, dbConn)
            cmd.CommandTimeout = 30

            Using adapter As New OleDbDataAdapter(cmd)
                adapter.Fill(ds, "Chapters")
            End Using
        End Using

        Dim dt As DataTable = ds.Tables("Chapters")

        For Each dr As DataRow In dt.Rows
            Dim filename As String = dr("ID") & dr("FileExtension")

            'get file info
            Dim fi As New FileInfo(LibraryInfo.BinaryDirPath & "Files\" & filename)

            If fi.Exists Then
                ' fi.Length / 1024 is floating-point division, and CInt rounds to the nearest
                ' whole number with ties going to even. So 1536 bytes gives 1.5 and then 2, 2560
                ' bytes gives 2.5 and then 2, and 500 bytes gives 0. A non-numeric ID makes CLng
                ' throw, which ends the whole upgrade with False.
                Dim updateFileSize As String = "UPDATE CV_VideoChapters SET FileSize = " & CInt(fi.Length / 1024) & " WHERE ID=" & CLng(dr("ID")) & ";"
                DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, updateFileSize)
            End If
        Next
        Return True

    End Function
    'In cvdb file only
    Private Function AddNewFileSizesToChapters(ByVal dbConn As OleDbConnection) As Boolean
        ' Same fill as InsertFileSizesInChaptersTable, limited to rows whose FileSize IS NULL.
        ' Rows that already have a size, including a size of 0, are not touched.
        Dim strSql As String

        strSql = "SELECT * FROM CV_VideoChapters WHERE FileSize IS NULL;"

        Dim ds As New DataSet
        Using cmd As New OleDbCommand(strSql, dbConn)
            cmd.CommandTimeout = 30

            Using adapter As New OleDbDataAdapter(cmd)
                adapter.Fill(ds, "Chapters")
            End Using
        End Using

        Dim dt As DataTable = ds.Tables("Chapters")

        For Each dr As DataRow In dt.Rows
            Dim filename As String = dr("ID") & dr("FileExtension")

            'get file info
            Dim fi As New FileInfo(LibraryInfo.BinaryDirPath & "Files\" & filename)

            If fi.Exists Then
                Dim updateFileSize As String = "UPDATE CV_VideoChapters SET FileSize = " & CInt(fi.Length / 1024) & " WHERE ID=" & CLng(dr("ID")) & ";"
                DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, updateFileSize)
            End If
        Next
        Return True

    End Function
    'In cvdb file only
    Private Function InsertFileSizesInResourcesTable(ByVal dbConn As OleDbConnection) As Boolean
        ' Resource files live in the Resources folder under LibraryInfo.BinaryDirPath and are
        ' named by the row ID followed by the Filename column; for example, ID 7 with report.pdf
        ' gives 7report.pdf. Sizes use the same kilobyte rounding as chapters.
        Dim strSql As String

        strSql = "SELECT * FROM CV_Resources;"

        Dim ds As New DataSet
        Using cmd As New OleDbCommand(strSql, dbConn)
            cmd.CommandTimeout = 30

            Using adapter As New OleDbDataAdapter(cmd)
                adapter.Fill(ds, "Resources")

            End Using
        End Using

        Dim dt As DataTable = ds.Tables("Resources")

        For Each dr As DataRow In dt.Rows
            Dim filename As String = dr("ID") & dr("Filename")

            'get file info
            Dim fi As New FileInfo(LibraryInfo.BinaryDirPath & "Resources\" & filename)

            If fi.Exists Then
                Dim updateFileSize As String = "UPDATE CV_Resources SET FileSize = " & CInt(fi.Length / 1024) & " WHERE ID=" & CLng(dr("ID")) & ";"
                DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, updateFileSize)

            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Resource counterpart of AddNewFileSizesToChapters: only rows with a NULL FileSize are looked
    ''' up and updated.
    ''' </summary>
    Private Function AddNewFileSizesToResources(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String

        strSql = "SELECT * FROM CV_Resources WHERE FileSize IS NULL;"

        Dim ds As New DataSet
        Using cmd As New OleDbCommand(strSql, dbConn)
            cmd.CommandTimeout = 30

            Using adapter As New OleDbDataAdapter(cmd)
                adapter.Fill(ds, "Resources")

            End Using
        End Using

        Dim dt As DataTable = ds.Tables("Resources")

        For Each dr As DataRow In dt.Rows
            Dim filename As String = dr("ID") & dr("Filename")

            'get file info
            Dim fi As New FileInfo(LibraryInfo.BinaryDirPath & "Resources\" & filename)

            If fi.Exists Then
                Dim updateFileSize As String = "UPDATE CV_Resources SET FileSize = " & CInt(fi.Length / 1024) & " WHERE ID=" & CLng(dr("ID")) & ";"
                DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, updateFileSize)

            End If
        Next
        Return True

    End Function
    'In cvdb file only
    Private Function InsertAttributesInVideosTable(ByVal dbConn As OleDbConnection) As Boolean
        Dim strSql As String

        ' Every existing video gets Attributes 0 once the column is added, so no row keeps NULL.
        strSql = "UPDATE CV_Videos SET Attributes = 0;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, strSql) >= 0
    End Function

End Class
