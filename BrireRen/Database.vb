' Supplies connections to the local library's Access database through the Jet OLE DB provider. The
' connection string is built once from LibraryInfo.DatabaseFilePath when the class is first used.
Imports System.Data.OleDb
Imports System.IO
Imports ElvaRia.Data.Local


Class Database
    Private Const CMD_TIMEOUT As Integer = 50
    Public Shared Property DefaultConnectionString() As String

    Shared Sub New()
        DefaultConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Persist Security Info=False",
           LibraryInfo.DatabaseFilePath)
    End Sub

    ''' <summary>
    ''' Returns a new, unopened connection, or Nothing after logging when the database file is
    ''' absent, so callers must check for Nothing before opening it.
    ''' </summary>
    Function GetConnection() As OleDbConnection

        If Not File.Exists(ElvaRia.Data.Local.LibraryInfo.DatabaseFilePath) Then 'Check for file existence
            ServerLog.Log("ElvaRia Publisher Service could not locate the database file. Error: -1150" & vbCr & vbCr & "It should be located at: " & vbCr & ElvaRia.Data.Local.LibraryInfo.DatabaseFilePath & vbCr & vbCr & "Please report this error to your system administrator." & vbCr & vbCr & "For more information please visit http://www.publisher-help.example/support/")
            Return Nothing
        Else
            Return New OleDbConnection(DefaultConnectionString)
        End If
    End Function

    Function OpenWithCheck(ByVal dbConn As OleDbConnection) As Boolean

        ' An Open failure throws to the caller. The state check logs and returns False when the
        ' connection is still not open afterwards.
        dbConn.Open()

        If dbConn.State <> ConnectionState.Open Then
            ServerLog.Log("ElvaRia Publisher Service could not connect to the database. Error: -1100")
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The adapter opens and closes the connection around Fill, and CMD_TIMEOUT allows 50 seconds.
    ''' A missing database file leaves the connection Nothing, and Fill then throws to the caller.
    ''' </summary>
    Function GetDataOC(ByVal query As String, ByVal tableName As String) As DataSet
        Dim ds As New DataSet
        Using dbConn As OleDbConnection = GetConnection()
            Using dbCmd As New OleDbCommand(query, dbConn)
                dbCmd.CommandTimeout = CMD_TIMEOUT

                Using dbAdp As New OleDbDataAdapter()
                    dbAdp.SelectCommand = dbCmd
                    dbAdp.Fill(ds, tableName)

                End Using
            End Using
        End Using

        Return ds

    End Function

End Class
