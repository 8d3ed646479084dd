' Adds a Checksum column to the CV_AudioChapters table when it is missing, as the step that brings
' the database to version 4.5. StartUpgrade owns the connection. It opens it, asks
' AudioChecksumExists, calls AddAudioChapterChecksum only when the column is absent, and closes
' the connection in Finally. Any exception is logged and turned into a False result.
Option Explicit On
Option Strict On

Imports System.Data.OleDb

Public Class CV45DBUpgrade

    Public Function StartUpgrade() As Boolean
        ServerLog.Log("Upgrading ElvaRia Publisher database to Version 4.5")

        Dim dbConnMgr As New Database()
        Dim m_dbConn As OleDbConnection = dbConnMgr.GetConnection()

        Dim success As Boolean = True

        Try
            m_dbConn.Open()

            If Not AudioChecksumExists(m_dbConn) Then
                If AddAudioChapterChecksum(m_dbConn) Then
                    ServerLog.Log("Audio chapter checksum is added successfully.")
                Else
                    success = False
                End If
            Else
                Console.WriteLine("Audio chapter checksum column already exists.")
            End If
        Catch ex As Exception
            ServerLog.Log(String.Format("An error occurred while upgrading Publisher database to be compatible with ElvaRia Publisher 4.5. {0}", ex.ToString()))
            success = False
        Finally
            m_dbConn.Close()
        End Try

        ' Returns False when the upgrade fails. Failures are also logged.
        Return success
    End Function

    Private Function AudioChecksumExists(ByVal dbConn As OleDbConnection) As Boolean
        ' The check uses the connection string, so it does not depend on the connection that
        ' StartUpgrade opened.
        Return FenviNor.DbUtilities.ColumnExists(dbConn.ConnectionString, "CV_AudioChapters", "Checksum")
    End Function

    Private Function AddAudioChapterChecksum(ByVal dbConn As OleDbConnection) As Boolean
        Dim query As String = "ALTER TABLE CV_AudioChapters ADD COLUMN Checksum VARCHAR(255);"
        Dim ret As Integer = DbUpgradeUtilities.ExecuteNonQueryUnsafe(dbConn, query)

        ' The helper logs an exception and returns -1, so any count of zero or more is treated as
        ' success.
        Return (ret >= 0)
    End Function

End Class
