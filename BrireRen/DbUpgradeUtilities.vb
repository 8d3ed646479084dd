' Runs a single non-query statement on a connection the caller has already opened, with a
' 30-second timeout. It logs any exception and returns -1 instead of throwing.
Imports System.Data.OleDb

Public Class DbUpgradeUtilities
    Public Shared Function ExecuteNonQueryUnsafe(ByVal dbConn As OleDbConnection, ByVal query As String) As Integer
        Try
            Using dbCmd As New OleDbCommand(query, dbConn)
                dbCmd.CommandTimeout = 30
                Return dbCmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ServerLog.Log(String.Format("DB upgrade query error. Exception: {0}", ex.ToString()))
            Return -1
        End Try
    End Function
End Class
