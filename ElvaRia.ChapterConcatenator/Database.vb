' Access to a Jet OLE DB database file whose path defaults to MainForm.LibraryDatabasePath. An
' instance builds its connection string once, at construction, and GetConnection hands out new
' unopened connections, returning Nothing after showing a message when the file is missing. The
' shared ExecuteScalar and ExecuteNonQuery open the connection they are given and close it in
' Finally, so callers must pass it closed. IsDatabaseEmpty and ExecuteQueryOC go through
' CvAccessConnetion on the library path instead.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System
Imports System.Data
Imports System.Configuration.ConfigurationManager
Imports System.IO

Imports FenviNor

Public Class Database

#Region "Class Variables"

    ''' <summary>
    ''' Field initializers run before the constructor body, so the dbPath overload overwrites this
    ''' default before the connection string is built.
    ''' </summary>
    Private databasePath As String = MainForm.LibraryDatabasePath
    Private cnStr As String

#End Region

#Region " Constructors"

	Public Sub New()
        ' cnStr is fixed here; later changes to databasePath would not reach it.
        SetConnectionString()
    End Sub

	Public Sub New(ByVal dbPath As String)
		databasePath = dbPath
        SetConnectionString()
	End Sub


#End Region

#Region "Private Methods"

	Public Function GetConnection() As OleDbConnection
		' A missing file shows a critical message and returns Nothing, so every caller has to test
		' the result for Nothing, as GetDataOC does.
		If Not File.Exists(databasePath) Then
			MsgBox("ElvaRia Publisher could not locate the ElvaRia database. " + "Error: -1150" + vbCr + vbCr + _
	"It should be located at: " + vbCr + DatabasePath + vbCr + vbCr + "Please report this error to your system administrator." + vbCr + vbCr + _
	"For more information please visit http://" + My.Resources.LocalWebSite + "/support/", MsgBoxStyle.Critical, "ElvaRia Publisher")

			Return Nothing
		End If

		' The connection is returned unopened, and the caller owns and disposes it.
		Dim oleDbConn As New OleDbConnection(cnStr)
		Return oleDbConn
	End Function

	Private Sub SetConnectionString()
        Me.cnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.databasePath & ";Persist Security Info=False"
    End Sub

#End Region

    ' ####################################################################################################
    ' Public functions
    ' ####################################################################################################

#Region "Public Methods"

    ''' <summary>
    ''' The check opens the connection and then always closes it in Finally, so True only means that
    ''' the database could be opened; cn is left closed.
    ''' </summary>
    Public Function OpenWithCheck(ByVal cn As OleDbConnection) As Boolean
        Try
            Try
                cn.Open()
            Catch ex As Exception
                MsgBox("ElvaRia Publisher was unable to open the ElvaRia database at the following location:" + vbCrLf + vbCrLf + databasePath + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                Return False
            End Try

            If cn.State <> ConnectionState.Open Then
                MsgBox("ElvaRia Publisher could not connect to the ElvaRia database. " + _
                       "Error: -1100" + _
                       vbCr + vbCr + _
                       "Please contact your system administrator", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Return False
            End If

            Return True
        Catch
            Return False

        Finally
            ' Errors while closing are only written to the console and do not change the returned
            ' value.
            Try
                If Not cn Is Nothing Then
                    cn.Close()
                End If
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try

        End Try
    End Function

	Public Shared Function IsDatabaseEmpty() As Boolean
		Try
			Using existing = New CvAccessConnetion(MainForm.LibraryDatabasePath)
				' Any exception, for example a missing file or table, is treated as an empty
				' database.
				Dim sql As String = "SELECT COUNT(ID) FROM CV_VideoChapters;"
				Dim count As Integer = existing.ExecuteScalar(Of Integer)(sql)
				' A count of 0 gives True; a count of 3 gives False.
				Return (count <= 0)
			End Using
		Catch ex As Exception
			Return True
		End Try
	End Function

#End Region

#Region "New Data Layer: sync with Library, SP"

    Public Function GetDataOC(ByVal sql As String, ByVal tableName As String) As DataSet
        Dim ds As New DataSet
        Using dbConn As OleDbConnection = Me.GetConnection()
            ' Without a connection, the caller gets an empty DataSet with no tables instead of an
            ' exception.
            If dbConn Is Nothing Then
                Return ds
            End If
            ' OleDbDataAdapter.Fill opens a closed connection itself and closes it again, so no
            ' Open call is needed here.
            Database.FillDataSet(sql, tableName, ds, dbConn)
        End Using
        Return ds
    End Function

    Public Shared Sub FillDataSet(ByVal sql As String, ByVal tableName As String, ByVal destDs As DataSet, ByVal dbConn As OleDbConnection)
        Using cmd As OleDbCommand = New OleDbCommand(sql, dbConn)
            cmd.CommandTimeout = 30
            Using da As OleDbDataAdapter = New OleDbDataAdapter
                da.SelectCommand = cmd
                ' Rows are added to the table named tableName, which is created if destDs does not
                ' have it yet.
                da.Fill(destDs, tableName)
            End Using
        End Using
    End Sub

    Public Function ExecuteQueryOC(ByVal sql As String) As Integer
		Using existing = New CvAccessConnetion(MainForm.LibraryDatabasePath)
				' This uses MainForm.LibraryDatabasePath rather than this instance's databasePath.
				Return existing.ExecuteScalar(Of Integer)(sql)
		End Using
	End Function

	Public Shared Function ExecuteScalar(Of T)(sql As String, dbConn As OleDbConnection) As T
		Try
			' The connection must arrive closed, because Open on an already open connection
			' throws.
			dbConn.Open()
			Using rCmd As New OleDbCommand(sql, dbConn)
				Dim result = rCmd.ExecuteScalar()
				' A DBNull result, or Nothing when there are no rows, returns Nothing, which is
				' T's default value (0 for Integer).
				If Not TypeOf (result) Is DBNull Then
					Return CType(result, T)
				End If
			End Using
			Return Nothing
		Finally
			If dbConn IsNot Nothing Then
				' The connection is closed even when an exception propagates.
				dbConn.Close()
			End If
		End Try
	End Function

	Public Shared Function ExecuteNonQuery(ByVal sql As String, dbConn As OleDbConnection) As Integer
		Dim result As Integer = 0
		Try
			dbConn.Open()
			Using cmd As New OleDbCommand(sql, dbConn)
				cmd.CommandTimeout = 30
				' This is the number of rows the statement affected.
				result = cmd.ExecuteNonQuery()
			End Using
			Return result
		Catch ex As Exception
			Throw ex
		Finally
			If dbConn IsNot Nothing Then
				dbConn.Close()
			End If
		End Try
	End Function

#End Region

End Class
