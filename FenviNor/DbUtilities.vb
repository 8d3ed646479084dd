Imports System.Data.OleDb
Imports System.IO
Imports System.Xml.Linq
Imports FenviNor.Log

''' <summary>
''' Represents a list of ElvaRia database utilities.
''' </summary>
Public Class DbUtilities

#Region " Methods & Functions "
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Returns the column data type from a specific table and column name.
    ''' </summary>
    ''' <param name="connectionString">The connection string to an access database.</param>
    ''' <param name="tableName">The table name to be used.</param>
    ''' <param name="columnName">The column name to be used.</param>
    ''' <returns>A string presenting the column data type if it exists; otherwise nothing.</returns>
    Public Shared Function GetColumnDataType(ByVal connectionString As String,
                                             ByVal tableName As String, ByVal columnName As String) As String
        ' Column names match case-insensitively. Any failure is logged, and the function returns
        ' Nothing.
        Try
            Dim tableSchema As DataTable = SchemaInfo(connectionString, tableName)
            ' DataType is the short type name produced by SchemaInfo, such as Int32 or String.
            Dim columnSchema As DataRow = tableSchema.Rows.Cast(Of DataRow).Where(Function(r) [String].Compare(CStr(r("ColumnName")), columnName, True) = 0).FirstOrDefault()

            If columnSchema IsNot Nothing Then
                Return CStr(columnSchema("DataType"))
            End If
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Failed to get the column data type. Table Name: {0}; Column Name: {1}", tableName, columnName), "{656AC7BC-B960-48A6-8B05-3389D304C787}")
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Checks if a specific column exists in a specific table or not.
    ''' </summary>
    ''' <param name="connectionString">The connection string to an access database.</param>
    ''' <param name="tableName">The table name to be used.</param>
    ''' <param name="columnName">The column name to be used.</param>
    ''' <returns><c>True</c> if the specific column exists; otherwise <c>False</c>.</returns>
    Public Shared Function ColumnExists(ByVal connectionString As String, _
                                        ByVal tableName As String, ByVal columnName As String) As Boolean
        ' False covers both a missing column and a failed lookup.
        Try
            Dim tableSchema As DataTable = SchemaInfo(connectionString, tableName)
            Return tableSchema.Rows.Cast(Of DataRow).Any(Function(r) [String].Compare(CStr(r("ColumnName")), columnName, True) = 0)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Failed to check if the column exists or not. Table Name: {0}; Column Name: {1}", tableName, columnName), "{BF39B37E-07B3-4046-87D5-49EE6D0C5387}")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Always returns a table with ColumnName and DataType columns. On any error the table comes
    ''' back empty, so callers see no columns rather than an exception.
    ''' </summary>
    Private Shared Function SchemaInfo(connectionString As String,
                                       tableName As String) As DataTable
        Dim schemaTable As New DataTable() With {.TableName = "Schema"}
        schemaTable.Columns.AddRange(New DataColumn() {New DataColumn("ColumnName", GetType(String)), New DataColumn("DataType", GetType(String))})

        Using connection As New OleDbConnection(connectionString)
            ' The query runs only to read its schema; KeyInfo asks the provider to include key
            ' column details.
            Using cmd As New OleDbCommand("SELECT * FROM " & QuoteTableName(tableName), connection)
                Try
                    connection.Open()
                    Dim tableSchema As DataTable = cmd.ExecuteReader(CommandBehavior.KeyInfo).GetSchemaTable()
                    tableSchema.TableName = "TableSchema"
                    Dim writer As New StringWriter()
                    ' The schema goes through XML so that each column row becomes a TableSchema
                    ' element for the LINQ query.
                    tableSchema.WriteXml(writer)

                    Dim xmlDefinition As New XDocument()
                    xmlDefinition = XDocument.Parse(writer.ToString())
                    ' DataType holds an assembly-qualified name: keeping the text before the first
                    ' comma and removing "System." turns "System.Int32, mscorlib, ..." into
                    ' "Int32".
                    Dim columnSchemas = xmlDefinition...<TableSchema>.Select(Function(T) New With {.Name = T.<ColumnName>.Value, .DataType = T.<DataType>.Value.Split(","c)(0).Replace("System.", "")}).ToList()

                    For Each columnInfo In columnSchemas
                        Dim r As DataRow = schemaTable.NewRow()
                        r("ColumnName") = columnInfo.Name
                        r("DataType") = columnInfo.DataType
                        schemaTable.Rows.Add(r)
                    Next

                Catch ex As Exception
                    LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Failed to retrieve database schema info. Table Name: {0}", tableName), "{DB68F198-3EB7-47F4-80A2-F386314A1B73}")
                Finally
                    connection.Close()
                End Try
            End Using
        End Using

        Return schemaTable
    End Function

    ''' <summary>
    ''' Brackets inside the name are removed and the whole name is wrapped, so "Order]s" becomes
    ''' "[Orders]". Null or empty names pass through unchanged.
    ''' </summary>
    Private Shared Function QuoteTableName(ByVal tableName As String) As String
        If String.IsNullOrEmpty(tableName) Then
            Return tableName
        End If

        Return "[" & tableName.Replace("[", "").Replace("]", "") & "]"
    End Function

#End Region
End Class
