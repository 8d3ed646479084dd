' Wraps an OleDbConnection that a subclass builds from its data source, and gives it open, close
' and disposal helpers. The subclass sets strDataSource and assigns hdlDataConn; the base opens,
' closes and releases that connection. The _Detailed variants act on the current state and then
' poll briefly, logging errors. The plain variants call Open or Close directly and throw when no
' connection exists. CvExcelConnection builds a Jet provider connection to an Excel workbook,
' rebuilding it when the path or header setting changes, but never opens it.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports FenviNor.Log

Public MustInherit Class CvConnection
	Implements IDisposable

	'Class variables
	'--------------------------------------------------------
	Private Const MAX_SLEEP_COUNT As Integer = 5
	''' <summary>
	''' Each poll waits this many milliseconds. The loop runs while the counter is at most
	''' MAX_SLEEP_COUNT, so at most six waits, about 300 ms, before giving up.
	''' </summary>
	Private Const NORMAL_SLEEP_TIME As Integer = 50

	Protected isDisposed As Boolean
	Protected strDataSource As String
	''' <summary>
	''' Replaced by subclasses and closed and disposed by DisposeConnection; it is Nothing until a
	''' data source is set.
	''' </summary>
	Protected hdlDataConn As OleDbConnection

	'Accessors
	'-----------------------------------------

	Public MustOverride Property DataSource() As String

	''' <summary>
	''' Returns the same instance this object later disposes; it may be Nothing before a data source
	''' is set.
	''' </summary>
	Public ReadOnly Property DataConnection() As OleDbConnection
		Get
			Return Me.hdlDataConn
		End Get
	End Property

	'Constructor
	'-----------------------------------------
	Public Sub New()
		Me.isDisposed = False
		Me.strDataSource = String.Empty
		Me.hdlDataConn = Nothing
	End Sub

	'Destructor
	'-----------------------------------------
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Protected Overloads Overridable Sub Dispose( _
		ByVal disposing As Boolean)

		' The flag makes repeated Dispose calls do nothing; the connection is released once and
		' both fields are cleared.
		If isDisposed = False Then
			'dispose resources here
			Call Me.DisposeConnection()

			Me.strDataSource = Nothing
			Me.hdlDataConn = Nothing

			Me.isDisposed = True
		End If
	End Sub

	'Protected Regions
	'-----------------------------------------

	Protected Function OpenConnection_Detailed() As Boolean
		' Becomes False only when no connection exists. Otherwise the result is True even if the
		' state never reached Open within the polling window.
		Dim blNoException As Boolean = True
		Dim intWhile As Integer = 0

		Try
			If Me.hdlDataConn Is Nothing Then
				LoggerManager(Of CvLogger).RecordMessage(Nothing, "Connection hasn't " & _
					"been initialized. Data Source: " & Me.strDataSource, "{F354ACDB-57CF-4a43-8507-A28D2F0F535B}")
				blNoException = False
				Return blNoException
			End If

			'Open connection
			If Me.hdlDataConn.State = ConnectionState.Broken Then
				' A broken connection is closed before it is opened again.
				Call Me.hdlDataConn.Close()
				Call Me.hdlDataConn.Open()
			ElseIf Me.hdlDataConn.State = ConnectionState.Closed Then
				Call Me.hdlDataConn.Open()
			ElseIf Me.hdlDataConn.State = ConnectionState.Connecting Then
			ElseIf Me.hdlDataConn.State = ConnectionState.Executing Then
			ElseIf Me.hdlDataConn.State = ConnectionState.Fetching Then
			ElseIf Me.hdlDataConn.State = ConnectionState.Open Then
			End If

			' Connecting, executing, fetching and open states are left alone; a connection not yet
			' Open gets up to six 50 ms waits.
			While Me.hdlDataConn.State <> ConnectionState.Open And intWhile <= MAX_SLEEP_COUNT
				Call System.Threading.Thread.Sleep(NORMAL_SLEEP_TIME)
				intWhile += 1
			End While

			Return blNoException
		Catch ex As System.Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, _
				"Error occurred while opening connection.", "{8A8DBF9E-A795-4567-8EFA-420D99CF6015}")
			' Errors are logged and rethrown, unlike CloseConnection_Detailed, which swallows
			' them.
			Throw
		End Try
	End Function

	''' <summary>
	''' No state check or waiting here; OleDbConnection.Open throws if the connection is already
	''' open.
	''' </summary>
	Protected Sub OpenConnection()
		If Me.hdlDataConn Is Nothing Then
			Throw New Exception(String.Format( _
				"Connection hasn't been initialized. Data Source: {0}", Me.strDataSource))
		End If

		'Open connection
		Me.hdlDataConn.Open()
	End Sub

	''' <summary>
	''' Closes only connections that are neither Broken nor Closed, then waits up to six 50 ms
	''' intervals for Closed.
	''' </summary>
	Protected Sub CloseConnection_Detailed()
		Dim intWhile As Integer = 0

		Try
			If Me.hdlDataConn Is Nothing = False Then
				If Me.hdlDataConn.State = ConnectionState.Broken Then
				ElseIf Me.hdlDataConn.State = ConnectionState.Closed Then
				ElseIf Me.hdlDataConn.State = ConnectionState.Connecting Then
					Call Me.hdlDataConn.Close()
				ElseIf Me.hdlDataConn.State = ConnectionState.Executing Then
					Call Me.hdlDataConn.Close()
				ElseIf Me.hdlDataConn.State = ConnectionState.Fetching Then
					Call Me.hdlDataConn.Close()
				ElseIf Me.hdlDataConn.State = ConnectionState.Open Then
					Call Me.hdlDataConn.Close()
				Else
					Call Me.hdlDataConn.Close()
				End If

				While Me.hdlDataConn.State <> ConnectionState.Closed And intWhile <= MAX_SLEEP_COUNT
					Call System.Threading.Thread.Sleep(NORMAL_SLEEP_TIME)
					intWhile += 1
				End While
			End If
		Catch ex As System.Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, _
				"Error occurred while closing connection. Data Source: " & Me.strDataSource, _
				"{5146A655-9BBA-4a2a-9C05-D0F5E380036D}")
		End Try
	End Sub

	Protected Sub CloseConnection()
		If Me.hdlDataConn Is Nothing Then
			Throw New Exception(String.Format( _
				"Connection hasn't been initialized. Data Source: {0}", Me.strDataSource))
		End If

		Me.hdlDataConn.Close()
	End Sub

	''' <summary>
	''' Closes and disposes the connection but leaves the field set, for EstablishConnection to
	''' replace or Dispose to clear. InvalidOperationException is ignored silently, other errors are
	''' logged, and nothing is rethrown.
	''' </summary>
	Protected Sub DisposeConnection()
		Try
			If Me.hdlDataConn Is Nothing = False Then
				'Close connection
				Call Me.CloseConnection()
				Me.hdlDataConn.Dispose()
			End If
		Catch ex As System.Threading.ThreadAbortException
			Throw
		Catch ex As InvalidOperationException
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage( _
				ex, String.Format( _
					"Error occurred while releasing the data connection. " & _
					"Data Source: {0}", Me.strDataSource), _
				"{900213B8-13E3-4b6c-AF8E-5B6C974516E8}")
		End Try
	End Sub
End Class

Public Class CvExcelConnection
	Inherits CvConnection

	'Class variables
	'-----------------------------------------
	Protected blHasHeaderRow As Boolean

	'Accessors
	'------------------------------------------------

	Public Overrides Property DataSource() As String
		Get
			Return Me.strDataSource
		End Get
		Set(ByVal value As String)
			Dim infoFile As FileInfo = Nothing

			' Nothing or empty keeps the current path and connection; a missing file throws
			' FileNotFoundException before anything is stored.
			If value Is Nothing Then Exit Property
			If value.Length = 0 Then Exit Property

			infoFile = New FileInfo(value)

			If infoFile.Exists = False Then _
				Throw New FileNotFoundException("Cannot find file. File: " & value)

			' Stored as an absolute path, then the connection is rebuilt but not opened.
			Me.strDataSource = infoFile.FullName

			'Connect
			Me.EstablishConnection()
		End Set
	End Property

	Public Property HasHeaderRow() As Boolean
		Get
			Return Me.blHasHeaderRow
		End Get
		Set(ByVal value As Boolean)
			' Reassigning DataSource rebuilds the connection with the new HDR value; with no path
			' set yet, the setter exits early and only the flag changes.
			Me.blHasHeaderRow = value
			'Reconnect
			Me.DataSource = Me.strDataSource
		End Set
	End Property

	'Constructor
	'-----------------------------------------

	Public Sub New()
		MyBase.New()

		' Defaults to reading the first sheet row as column names.
		Try
			'properties initialization
			Me.blHasHeaderRow = True
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while " & _
			  "initializing a CvExcelConnection.", "{7216DC7C-2450-4a48-9CF9-7198E9A395D1}")
			Throw
		End Try
	End Sub

	Public Sub New(ByVal lpDbPath As String)
		Me.New()

		Try
			' Going through the property means a missing file throws FileNotFoundException, which
			' is logged and rethrown.
			Me.DataSource = lpDbPath
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while " & _
			  "initializing a CvExcelConnection. Database: " & lpDbPath, "{860C2D4A-130E-42b9-A56D-75E5D177BE8D}")
			Throw
		End Try
	End Sub

	'Destructor
	'-----------------------------------------
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If isDisposed = False Then
			MyBase.Dispose(disposing)
		End If
	End Sub

	'Protected Regions
	'-----------------------------------------

	Protected Sub EstablishConnection()
		Dim strHeaderRow As String = String.Empty
		Dim strConnString As String = String.Empty

		Try
			' HDR tells the provider whether the first row holds column names.
			If Me.blHasHeaderRow = True Then
				strHeaderRow = "YES"
			Else
				strHeaderRow = "NO"
			End If

			' Extended Properties is wrapped in Chr(34) because its value contains semicolons. For
			' a workbook with a header row, the string ends with ;Extended Properties="Excel
			' 8.0;HDR=YES;".
			strConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data " & _
				"Source={0};Extended Properties=" & Chr(34) & "Excel 8.0;HDR={1};" & Chr(34)
			strConnString = String.Format(strConnString, Me.strDataSource, strHeaderRow)

			' The previous connection is closed and disposed first, so a path or header change
			' never leaves it open.
			Me.DisposeConnection()
			Me.hdlDataConn = New OleDbConnection(strConnString)

		Catch ex As System.Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, _
				"Error occurred while establishing connection. Source: " & Me.strDataSource, _
				"{128E3CD0-B615-4610-A4E6-EDBAD450FFC6}")
			Throw
		End Try
	End Sub
End Class
