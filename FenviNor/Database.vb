Imports System.Data.OleDb
Imports FenviNor.Log

''' <summary>
''' The library database (Jet .mdb) seen through DataSets: Fill loads a table of a DataSet from a
''' SELECT, Update writes the changed rows of one table back. After an insert, the new AutoNumber
''' of the PrimaryKey column is read back into the row.
''' </summary>
Public Class Database
    Inherits CvAccessConnetion

    Private strPrimaryKey As String = String.Empty

    ''' <summary>
    ''' The AutoNumber column that Update fills in on inserted rows. Empty leaves them as they are.
    ''' </summary>
    Public Property PrimaryKey() As String
        Get
            Return strPrimaryKey
        End Get
        Set(ByVal value As String)
            strPrimaryKey = value
        End Set
    End Property

    ''' <summary>
    ''' True lets Update skip a row that another writer changed meanwhile (a concurrency
    ''' violation) and go on with the others, instead of failing.
    ''' </summary>
    Public Property AcceptConcurrencyIssue() As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal databaseFilePath As String)
        MyBase.New(databaseFilePath)
    End Sub

    ''' <summary>
    ''' Loads the rows of sql into table tableName of ds, returns the number of rows added. values
    ''' fill the ? placeholders of sql in order.
    ''' </summary>
    Public Function Fill(ByRef ds As DataSet, ByVal tableName As String, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        If Me.isDisposed Then
            Throw New ObjectDisposedException(Me.GetType().Name)
        End If
        Try
            OpenConnection()
            Using adp As New OleDbDataAdapter(sql, hdlDataConn)
                For Each value In values
                    adp.SelectCommand.Parameters.AddWithValue("?", value)
                Next
                Return adp.Fill(ds, tableName)
            End Using
        Finally
            CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Writes the added, changed and deleted rows of table tableName of ds to the table of the same
    ''' name, returns the number of rows written.
    ''' </summary>
    Public Function Update(ByVal ds As DataSet, ByVal tableName As String) As Integer
        If Me.isDisposed Then
            Throw New ObjectDisposedException(Me.GetType().Name)
        End If
        Try
            OpenConnection()
            Using adp As New OleDbDataAdapter(String.Format("SELECT * FROM [{0}]", tableName), hdlDataConn)
                Using builder As New OleDbCommandBuilder(adp)
                    builder.QuotePrefix = "["
                    builder.QuoteSuffix = "]"
                    AddHandler adp.RowUpdated, AddressOf OnRowUpdated
                    Return adp.Update(ds, tableName)
                End Using
            End Using
        Finally
            CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Jet hands out the AutoNumber only through @@IDENTITY on the same connection.
    ''' </summary>
    Private Sub OnRowUpdated(ByVal sender As Object, ByVal e As OleDbRowUpdatedEventArgs)
        If AcceptConcurrencyIssue AndAlso TypeOf e.Errors Is DBConcurrencyException Then
            e.Status = UpdateStatus.SkipCurrentRow
            Return
        End If
        If e.Status <> UpdateStatus.Continue OrElse e.StatementType <> StatementType.Insert Then
            Return
        End If
        If String.IsNullOrEmpty(strPrimaryKey) OrElse Not e.Row.Table.Columns.Contains(strPrimaryKey) Then
            Return
        End If
        Using cmd As New OleDbCommand("SELECT @@IDENTITY", e.Command.Connection, e.Command.Transaction)
            Dim column As DataColumn = e.Row.Table.Columns(strPrimaryKey)
            Dim blReadOnly As Boolean = column.ReadOnly
            column.ReadOnly = False
            e.Row(column) = Convert.ChangeType(cmd.ExecuteScalar(), column.DataType)
            column.ReadOnly = blReadOnly
            e.Row.AcceptChanges()
        End Using
    End Sub

    ''' <summary>
    ''' The first column of the first row of sql, Nothing when there is none.
    ''' </summary>
    Public Overloads Function ExecuteScalar(ByVal sql As String) As Object
        Return ExecuteScalar(Of Object)(sql)
    End Function

    Protected Shared Sub RecordMessage(ByVal lpEx As Exception, ByVal lpStrMsg As String, ByVal lpStrTraceCode As String)
        LoggerManager(Of CvLogger).RecordMessage(lpEx, lpStrMsg, lpStrTraceCode)
    End Sub

End Class
