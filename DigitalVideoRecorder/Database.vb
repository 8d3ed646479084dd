Imports System.Data.OleDb

''' <summary>
''' Wraps one Jet (.mdb) database file. Every method shows its own message box on failure instead of
''' throwing.
''' </summary>
Public Class Database

#Region "Private members"
    ''' <summary>
    ''' database path
    ''' </summary>
    Dim databasePath As String
	Dim DBCn As OleDbConnection

#End Region

#Region "Constructor"

    Public Sub New(ByVal dbPath As String)
        databasePath = dbPath
    End Sub
#End Region

#Region "Public methods"

    ''' <summary>
    ''' Check if the database file exists. SHOW error message if database file does not exist
    ''' </summary>
    ''' <returns>returns OlddbConnection object on success. Returns nothing otherwise</returns>
    Public Function getConnection() As OleDbConnection
        ' Callers get Nothing after the message box and must check for it before opening.
        If System.IO.File.Exists(databasePath) = False Then
            MsgBox("ElvaRia Library could not locate the library database. Error: -1150" & vbCr & vbCr & _
            "It should be located at: " & vbCr & databasePath & vbCr & vbCr & _
            "Please report this error to your system administrator." & vbCr & vbCr & _
			"For more information please visit the ElvaRia Support website", MsgBoxStyle.Critical, "ElvaRia Library")
            Return Nothing
        End If
        Return New OleDbConnection(getConnectionString())

    End Function

    ''' <summary>
    ''' Get the connection string for the jet database
    ''' </summary>
    ''' <returns>returns connecion string on success. Errors otherwise</returns>
    Public Function getConnectionString() As String
        ' The Jet 4.0 provider exists only for 32-bit processes.
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath & ";Persist Security Info=False"

    End Function

    ''' <summary>
    ''' Open the database connection with implicit check if the database file exists
    ''' </summary>
    ''' <param name="cn">Connection object to open</param>
    ''' <returns>returns true if database connection was successfully open. Returns false otherwise</returns>
    Public Function openWithCheck(ByVal cn As System.Data.OleDb.OleDbConnection) As Boolean
        Try
            cn.Open()
        Catch ex As Exception
            MsgBox("ElvaRia Library was unable to open the ElvaRia Library Server database at the following location:" _
            & ControlChars.NewLine & ControlChars.NewLine & databasePath & ControlChars.NewLine & ControlChars.NewLine & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Library")
            Return False
        End Try
        ' Open can return without throwing yet leave the connection closed. That case is reported
        ' separately from an exception.
        If cn.State <> ConnectionState.Open Then
            MsgBox("ElvaRia Library could not connect to the library database. Error: -1100" & vbCr & vbCr & _
            "Please contact your system administrator", MsgBoxStyle.Critical, "ElvaRia Library")
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Check if the connection is open
    ''' </summary>
    ''' <returns>Boolean value, true if connection is open, false else</returns>
    Public Function checkState(ByVal cn As System.Data.OleDb.OleDbConnection) As Boolean
        Try
            If cn.State = ConnectionState.Open Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Check if database is empty
    ''' </summary>
    ''' <returns>Boolean value, true if database is empty, false else</returns>
    Public Function isDatabaseEmpty() As Boolean
        'check for chapters
        Dim cn As OleDbConnection = Nothing
        Try

            'procedure variables
            cn = Me.getConnection()
            ' This starts as True, and only a readable count above zero clears it. An unreadable
            ' count therefore reports the database as empty.
            Dim success As Boolean = True
            Dim query As String = _
            "SELECT count(*) AS totalChapters " & _
            "FROM CV_VideoChapters;"

            ' When the file is missing, cn is Nothing and this throws. The outer Catch then
            ' reports the database as empty, after getConnection's message.
            cn.Open()

            Dim cmd As New OleDbCommand(query, cn)
            cmd.CommandTimeout = 30
            Dim dataAdapter As New OleDbDataAdapter
            dataAdapter.SelectCommand = cmd
            Dim myDataSet As New DataSet
            dataAdapter.Fill(myDataSet, "Chapters")
            Dim mydatatable As DataTable = myDataSet.Tables("Chapters")

            Try
                ' count(*) always returns exactly one row, so row 0, column 0 holds the total.
                Dim totalChapters As Integer = CInt(mydatatable.Rows(0)(0))
                If totalChapters > 0 Then
                    success = False
                End If
            Catch

            End Try

            myDataSet.Dispose()
            dataAdapter.Dispose()
            cmd.Connection.Close()

            Return success

        Catch
            ' Any failure counts as an empty database.
            If cn IsNot Nothing Then cn.Close()
            Return True
        End Try

    End Function

	''' <summary>
	''' Opens the shared DBCn, fills the DataSet under the given table name and closes it again. The
	''' filled rows stay usable after the connection is closed.
	''' </summary>
	Public Function GetDataOC(ByVal query As String, ByVal table As String) As DataSet
		Dim ds As New DataSet()
		If Not OpenDB() Then Return ds
		Dim cmd As New OleDbCommand(query, DBCn)
		cmd.CommandTimeout = 30
		Dim da As New OleDbDataAdapter
		da.SelectCommand = cmd
		Try
			da.Fill(ds, table)
		Finally
			CloseDB()
		End Try
		Return ds
	End Function

    ''' <summary>
    ''' Open database connection in order to make Db calls
    ''' </summary>
    ''' <returns>Boolean value, true if succcessfully opened, false else</returns>
	Public Function OpenDB() As Boolean
		Try
			DBCn = Me.getConnection()
			DBCn.Open()
		Catch ex As Exception
			MsgBox("ElvaRia Library was unable to open the ElvaRia Library Server database at the following location:" _
				& ControlChars.NewLine & ControlChars.NewLine & databasePath & ControlChars.NewLine & ControlChars.NewLine & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Library")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Close database connection
    ''' </summary>
    Public Sub CloseDB()
        ' Errors while closing are ignored, and DBCn keeps the disposed connection until the next
        ' OpenDB.
        Try
            If Not DBCn Is Nothing Then
                DBCn.Close()
                DBCn.Dispose()
            End If
        Catch e As Exception

        End Try
    End Sub

#End Region


End Class
