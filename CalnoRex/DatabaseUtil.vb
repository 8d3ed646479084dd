' Helpers that run complete SQL strings through OLE DB with a fixed 50-second command timeout.
' ExecuteNonQuery and ExecuteScalar share one connection rule: if the caller's connection is not
' open, they open it and close it again in Finally; otherwise they leave it open for the caller.
' FillData leaves connection handling to the data adapter.
Imports System.Data.OleDb

Friend Class DatabaseUtil

#Region "Private Constants"
    ''' <summary>
    ''' CommandTimeout is in seconds and is applied to all three methods, not only to selects.
    ''' </summary>
    Private Const SELECT_CMD_TIMEOUT As Integer = 50
#End Region

#Region "Public Methods"
    Public Shared Function ExecuteNonQuery(query As String, dbConn As OleDbConnection) As Integer

        Using cmd As New OleDbCommand(query, dbConn)
            cmd.CommandTimeout = SELECT_CMD_TIMEOUT
            ' The state is captured before opening, so Finally closes only a connection that this
            ' call opened.
            Dim initialConnState As Boolean = (dbConn.State = ConnectionState.Open)

            Try
                If Not initialConnState Then
                    dbConn.Open()
                End If
                ' Returns the affected row count reported by the provider.
                Return cmd.ExecuteNonQuery()
            Catch ex As Exception
                Throw ex
            Finally
                If Not initialConnState Then
                    dbConn.Close()
                End If
            End Try
        End Using
    End Function

    Public Shared Function ExecuteScalar(Of TRETURN)(query As String, dbConn As OleDbConnection) As TRETURN
        Using cmd As New OleDbCommand(query, dbConn)
            cmd.CommandTimeout = SELECT_CMD_TIMEOUT
            Dim initialConnState As Boolean = (dbConn.State = ConnectionState.Open)

            Try
                If Not initialConnState Then
                    dbConn.Open()
                End If
                Dim obj As Object = cmd.ExecuteScalar()
                ' A query with no rows gives Nothing and a null column gives DBNull. Both map to
                ' Nothing, which becomes the type's default, for example 0 for Integer.
                If obj Is Nothing OrElse obj Is DBNull.Value Then
                    Return Nothing
                Else
                    ' If the value cannot convert to TRETURN, CType throws, and the exception
                    ' propagates after Finally has run.
                    Return CType(obj, TRETURN)
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If Not initialConnState Then
                    dbConn.Close()
                End If
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Function will fill dataset using given query against given db connection.
    ''' </summary>
    ''' <param name="tableName">the desired table name</param>
    ''' <param name="query">The desired query</param>
    ''' <param name="destDs">The desired dataset</param>
    ''' <param name="dbConn">opened OleDbConnection</param>
    Public Shared Function FillData(tableName As String, query As String, destDs As DataSet, dbConn As OleDbConnection) As Integer

        Using cmd As New OleDbCommand(query, dbConn)
            cmd.CommandTimeout = SELECT_CMD_TIMEOUT
            Using dataAdapter As New OleDbDataAdapter
                dataAdapter.SelectCommand = cmd
                ' Fill opens and closes a closed connection itself, so either state works. Rows
                ' are added to the table named tableName, which is created if absent, and the
                ' number of rows is returned.
                Return dataAdapter.Fill(destDs, tableName)
            End Using

        End Using
    End Function

#End Region

End Class
