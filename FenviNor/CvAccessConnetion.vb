' Wraps an Access database file behind an OLE DB connection held by the CvConnection base, and
' rebuilds that connection whenever the file path or the read-only flag changes. Each query helper
' opens the connection, runs one command and closes the connection again in a Finally block, so
' every call stands alone. ExecuteNonQueryProtectedMode also serialises writes across processes
' through a named system mutex. That mutex is created on first use and closed on dispose.
Imports System.Data.OleDb
Imports FenviNor.Log

Public Class CvAccessConnetion
	Inherits CvConnection

#Region " Fields "
	Protected blReadOnly As Boolean = False
	Private Const ExecuteNonQuery_Lock_TIMEOUT As Integer = 5000
	''' <summary>
	''' Fallback mutex name, used when no file name can be taken from the data source.
	''' </summary>
	Private Const ExecuteNonQuery_Lock_ID As String = "Global\{42B001A6-B37B-4D60-B23F-70BD860278A1}"
	Private mutexExecuteNonQuery As System.Threading.Mutex
#End Region

#Region " Properties "

	Public Overrides Property DataSource() As String
		Get
			Return strDataSource
		End Get
		Set(ByVal value As String)
			Dim strPath As String = String.Empty
			Dim fileDb As IO.FileInfo = Nothing

			' FullName resolves a relative path against the current directory, so the stored
			' source is always absolute; a missing file throws before any state changes.
			fileDb = New IO.FileInfo(value)
			If fileDb.Exists Then
				strDataSource = fileDb.FullName
				'Close data connection existed and establish new one.
				EstablishConnection()
			Else
				Throw New IO.FileNotFoundException(String.Concat("Cannot find file. File: ", value))
			End If
		End Set
	End Property

	Public Property IsReadOnly() As Boolean
		Get
			Return blReadOnly
		End Get
		Set(ByVal value As Boolean)
			' The connection is rebuilt only when the flag actually flips and a data source has
			' already been set; assigning the current value again does nothing.
			If blReadOnly Then
				If Not value Then
					blReadOnly = False
					If strDataSource.Length > 0 Then
						EstablishConnection()
					End If
				End If
			Else
				If value Then
					blReadOnly = True
					If strDataSource.Length > 0 Then
						EstablishConnection()
					End If
				End If
			End If
		End Set
	End Property
#End Region

#Region " Constructor & Destructor "
	Public Sub New()
	End Sub

	Public Sub New(ByVal databaseFilePath As String)
		Me.New()
		Me.DataSource = databaseFilePath
	End Sub
#End Region

#Region " Functions "

	''' <summary>
	''' The mutex is closed only on the first dispose; the base then releases the connection.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If isDisposed = False Then
			DisposeExecuteNonQueryMutex()
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private Sub InitializeExecuteNonQueryMutex()
		Try
			' The mutex is created once per instance, so a later DataSource change keeps the name
			' chosen the first time.
			If (mutexExecuteNonQuery IsNot Nothing) Then
				Return
			End If

			Dim mutexName As String = Nothing
			If (Not String.IsNullOrEmpty(strDataSource)) Then
				' The lock is named after the database file, e.g. "C:\db\Sales.mdb" gives
				' "Global\Sales", so every process using a file of that name shares one lock; the
				' Global prefix makes it visible across sessions.
				mutexName = System.IO.Path.GetFileNameWithoutExtension(strDataSource)
				If (Not String.IsNullOrEmpty(mutexName)) Then
					mutexName = String.Format("Global\{0}", mutexName)
				End If
			End If

			If (String.IsNullOrEmpty(mutexName)) Then
				mutexName = ExecuteNonQuery_Lock_ID
			End If

			mutexExecuteNonQuery = MutexCreator.CreateMutex(mutexName)
		Catch err As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			Throw
		End Try
	End Sub

	Private Sub DisposeExecuteNonQueryMutex()
		Try
			If (mutexExecuteNonQuery IsNot Nothing) Then
				mutexExecuteNonQuery.Close()
				mutexExecuteNonQuery = Nothing
			End If
		Catch err As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
		End Try
	End Sub

	'Close existed data connection and establish new one.
	Protected Sub EstablishConnection()
		Dim strMode As String = String.Empty
		Dim strConnect As String = String.Empty

		' Read mode opens the file read-only; otherwise other connections may read and write it at
		' the same time.
		If blReadOnly Then
			strMode = "Read"
		Else
			strMode = "Share Deny None"
		End If

		strConnect = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Mode={1};Persist Security Info=False;"
		strConnect = String.Format(strConnect, strDataSource, strMode)

		' The previous connection is disposed before it is replaced, so it is not left open.
		DisposeConnection()
		hdlDataConn = New System.Data.OleDb.OleDbConnection(strConnect)
	End Sub

	Public Function HasColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
		Try
			If Me.IsDisposed = True Then
				Throw New Exception("Connecter has been disposed.")
			End If

			Using dsRecord As New DataSet
				Dim strCmd As String = String.Format("SELECT TOP 1 * FROM {0} ", tableName)

				Using adp As New OleDbDataAdapter(strCmd, hdlDataConn)
					adp.Fill(dsRecord, strCmd)
					If dsRecord.Tables.Count = 0 Then
						Return False
					End If
					' Only column names are checked, taken from the schema of at most one row, so
					' an empty table still reports its columns.
					If dsRecord.Tables(0).Columns.IndexOf(columnName) = -1 Then
						Return False
					End If
				End Using
			End Using
			Return True
		Catch threadEx As System.Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while checking if there is column available.",
				"{7F9589B3-384D-4bdc-B8F5-762C20069B81}")

			Throw
		End Try
	End Function

	Public Overridable Function ExecuteScalar(Of T)(ByVal sql As String) As T
		Try
			OpenConnection()
			Using cmdCvr As New System.Data.OleDb.OleDbCommand(sql, hdlDataConn)
				Dim objResult As Object = cmdCvr.ExecuteScalar()
				' A DBNull result falls through to Return Nothing, giving the default of T, e.g. 0
				' for Integer; any other value is converted to T implicitly.
				If TypeOf objResult IsNot System.DBNull Then
					Return objResult
				End If
			End Using
		Finally
			CloseConnection()
		End Try

		Return Nothing
	End Function

	Public Function ExecuteNonQuery(ByVal sql As String) As Integer
		Dim result As Integer = 0

		Try
			OpenConnection()

			Using cmd As New System.Data.OleDb.OleDbCommand(sql, hdlDataConn)
				' The timeout is in seconds.
				cmd.CommandTimeout = 30
				result = cmd.ExecuteNonQuery()
			End Using
			Return result
		Finally
			CloseConnection()
		End Try
	End Function

	Public Function ExecuteNonQueryProtectedMode(ByVal sql As String) As Integer
		Dim result As Integer = 0

		InitializeExecuteNonQueryMutex()

		' Waits up to five seconds for the lock; on timeout nothing runs and -1 is returned, which
		' callers must tell apart from an affected-row count.
		If (Me.mutexExecuteNonQuery.WaitOne(CvAccessConnetion.ExecuteNonQuery_Lock_TIMEOUT, False)) Then
			Try
				OpenConnection()

				Using cmd As New System.Data.OleDb.OleDbCommand(sql, hdlDataConn)
					cmd.CommandTimeout = 30
					result = cmd.ExecuteNonQuery()
				End Using
				Return result
			Finally
				' Runs even when opening or executing fails, so an acquired lock is always
				' released.
				CloseConnection()
				Me.mutexExecuteNonQuery.ReleaseMutex()
			End Try
		End If

		Return -1
	End Function

#End Region

End Class
