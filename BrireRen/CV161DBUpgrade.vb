Imports System.Data.OleDb

''' <summary>
''' Brings a database up to 1.6.1 by adding Checksum to CV_Resources when the probe finds it
''' missing. Returns False when an error occurs, and errors are written only to the console.
''' </summary>
Class CV161DBUpgrade

    Public Sub New()

    End Sub

    Public Function StartUpgrade() As Boolean
        ServerLog.Log("Upgrading ElvaRia Publisher database to Version 1.6.1")
        Dim db As New Database()
        Dim conn = db.GetConnection()
        Try
            conn.Open()
            If EnsureCV_ResourceChecksumExistsInDatabase(conn) = False Then
                ServerLog.Log("CV_Resources does not have the Checksum column.")
                AddCV_ResourceChecksumColumn(conn)
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
            Return False
        Finally
            conn.Close()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' A result of zero or more counts as the column existing, and a negative one leads to the
    ''' column being added.
    ''' </summary>
    Public Function EnsureCV_ResourceChecksumExistsInDatabase(ByVal dbConn As OleDbConnection) As Boolean
        Dim testQuery = "SELECT Checksum FROM CV_Resources;"
        Return DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, testQuery) >= 0
    End Function

    Private Function AddCV_ResourceChecksumColumn(ByVal dbConn As OleDbConnection) As Boolean
        Dim sqlList As New List(Of String)
        ' No default is given, so rows already in the table get no checksum value.
        sqlList.Add("ALTER TABLE CV_Resources ADD COLUMN Checksum VarChar;")
        For Each sql As String In sqlList
            DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, sql)
        Next

        Return True
    End Function

End Class
