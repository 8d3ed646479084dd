' Gives access to an Access database file through OLE DB. An instance builds its connection string
' from the shared LibraryDatabasePath or from a path passed in. GetConnection checks that the file
' exists and returns an unopened connection. The shared helpers ExecuteScalar and ExecuteNonQuery
' open and close the connection they are given, so it must be closed on entry.
' ExecuteInOneTransaction instead expects an open connection. IsDatabaseEmpty and ExecuteQueryOC
' always use LibraryDatabasePath, whichever path the instance holds.
Imports System.Data
Imports System.Data.OleDb
Imports FenviNor

Friend Class Database

    ''' <summary>
    ''' The initializer runs before either constructor body, so the path-taking constructor
    ''' overrides it before the string is built.
    ''' </summary>
    Private databasePath As String = LibraryDatabasePath
    Private cnStr As String


    Public Sub New()
        SetConnectionString()
    End Sub

    Public Sub New(ByVal dbPath As String)
        databasePath = dbPath
        ' The path is copied into cnStr here; the string is not rebuilt later.
        SetConnectionString()
    End Sub

    ''' <summary>
    ''' Returns Nothing after warning the user if the file is missing. Otherwise it returns a new
    ''' connection that is still closed.
    ''' </summary>
    Public Function GetConnection() As OleDbConnection
        If Not IO.File.Exists(databasePath) Then
            MsgBox("ElvaRia Publisher could not locate the ElvaRia database. Error: -1150" & vbCr & vbCr & "It should be located at: " & vbCr & databasePath & vbCr & vbCr & "Please report this error to your system administrator.", MsgBoxStyle.Critical, "ElvaRia Publisher")
            Return Nothing
        End If
        Return New OleDbConnection(cnStr)
    End Function

    Private Sub SetConnectionString()
        cnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath & ";Persist Security Info=False"
    End Sub

    ''' <summary>
    ''' Works as a probe: it opens the connection and then closes it in Finally. A True result means
    ''' the database could be opened, but cn is closed again on return.
    ''' </summary>
    Public Function OpenWithCheck(ByVal cn As OleDbConnection) As Boolean
        Try
            Try
                cn.Open()
            Catch ex As Exception
                MsgBox("ElvaRia Publisher was unable to open the ElvaRia database at the following location:" & vbNewLine & vbNewLine & databasePath & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                Return False
            End Try

            If cn.State <> ConnectionState.Open Then
                MsgBox("ElvaRia Publisher could not connect to the ElvaRia database. Error: -1100" & vbCr & vbCr & "Please contact your system administrator", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        Finally
            Try
                If cn IsNot Nothing Then cn.Close()
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Try
    End Function


    ''' <summary>
    ''' Any failure, such as a missing table or file, counts as empty. A count of 0 also returns
    ''' True.
    ''' </summary>
    Public Shared Function IsDatabaseEmpty() As Boolean
        Try
            Using conn As New FenviNor.CvAccessConnetion(LibraryDatabasePath)
                Dim sql As String = "SELECT COUNT(ID) FROM CV_VideoChapters;"
                Return conn.ExecuteScalar(Of Integer)(sql) <= 0
            End Using

        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Function GetDataOC(ByVal sql As String, ByVal tableName As String) As DataSet
        Dim ds As DataSet = New DataSet()

        ' The Using block disposes the connection after the fill. The adapter opens a closed
        ' connection itself.
        Using conn As OleDbConnection = GetConnection()
            FillDataSet(sql, tableName, ds, conn)
            Return ds
        End Using
    End Function

    Public Shared Sub FillDataSet(ByVal sql As String, ByVal tableName As String, ByVal destDs As DataSet, ByVal dbConn As OleDbConnection)
        Using cmd As OleDbCommand = New OleDbCommand(sql, dbConn)
            cmd.CommandTimeout = 30
            Using da As New OleDbDataAdapter
                da.SelectCommand = cmd
                da.Fill(destDs, tableName)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Runs the commands, which share one connection the caller has opened, in one transaction:
    ''' all are written or none is. The connection is closed again, also when one fails.
    ''' </summary>
    Public Shared Sub ExecuteInOneTransaction(ByVal ParamArray commands() As OleDbCommand)
        ' All commands must share the first command's connection, because only that one gets the
        ' transaction. An empty call fails at commands(0).
        Dim conn As OleDbConnection = commands(0).Connection
        Dim transaction As OleDbTransaction = conn.BeginTransaction()
        Try
            For Each cmd As OleDbCommand In commands
                cmd.Transaction = transaction
                cmd.ExecuteNonQuery()
            Next
            transaction.Commit()
        Catch
            ' Rollback undoes the commands that already ran, and Throw passes the original
            ' exception to the caller.
            transaction.Rollback()
            Throw
        Finally
            ' The connection is closed on success too, so callers must reopen it before using it
            ' again.
            conn.Close()
        End Try
    End Sub

    Public Function ExecuteQueryOC(ByVal sql As String) As Integer
        Using conn As New FenviNor.CvAccessConnetion(LibraryDatabasePath)
            Return conn.ExecuteScalar(Of Integer)(sql)
        End Using
    End Function


    Public Shared Function ExecuteScalar(Of T)(ByVal sql As String, ByVal dbConn As OleDbConnection) As T
        Try
            ' The connection must be closed on entry, because Open fails on one that is already
            ' open.
            dbConn.Open()
            Using cmd As OleDbCommand = New OleDb.OleDbCommand(sql, dbConn)
                Dim obj As Object = cmd.ExecuteScalar()
                ' A DBNull result and a no-row (Nothing) result both fall through to the default
                ' of T, for example 0 for Integer.
                If Not TypeOf obj Is DBNull Then Return CType(obj, T)
            End Using
            Return Nothing
        Finally
            If dbConn IsNot Nothing Then dbConn.Close()
        End Try
    End Function

    Public Shared Function ExecuteNonQuery(ByVal sql As String, ByVal dbConn As OleDbConnection) As Integer
        Dim rc As Integer = 0

        Try
            dbConn.Open()

            Using cmd As OleDbCommand = New OleDb.OleDbCommand(sql, dbConn)
                cmd.CommandTimeout = 30
                rc = cmd.ExecuteNonQuery()
            End Using

            ' The affected row count is returned. Any exception still propagates, and the
            ' connection is closed first in Finally.
            Return rc
        Catch ex As Exception
            Throw ex
        Finally
            If dbConn IsNot Nothing Then
                dbConn.Close()
            End If
        End Try
    End Function

   
End Class
