Imports System.Data.OleDb
Imports System.Runtime.CompilerServices

''' <summary>A call on the UI thread with one argument (Control.Invoke).</summary>
Public Delegate Sub MethodInvoker(Of T)(ByVal arg As T)

''' <summary>Small helpers the main window calls: actions over each item of a sequence.</summary>
Public Module CollectionUtility

    ''' <summary>Runs action for each item, in order.</summary>
    Public Sub ForEach(Of T)(ByVal items As IEnumerable(Of T), ByVal action As Action(Of T))
        For Each item In items.ToList()
            action(item)
        Next
    End Sub

    ''' <summary>Runs action for each item, in order; an item whose action throws is logged and skipped.</summary>
    Public Sub Iterate(Of T)(ByVal items As IEnumerable(Of T), ByVal action As Action(Of T))
        For Each item In items.ToList()
            Try
                action(item)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{9E1B3C58-2D47-4A6E-8F05-C7A1D2E3B4F6}")
            End Try
        Next
    End Sub

    ''' <summary>Runs every statement of the parameter in one transaction on the (closed or open) connection.</summary>
    <Extension()>
    Public Function ExecuteNonQuery(ByVal connection As OleDbConnection, ByVal parameter As OleDbTransactionParameter) As Integer
        Dim opened = connection.State <> ConnectionState.Open
        If opened Then connection.Open()
        Dim transaction = connection.BeginTransaction()
        Try
            Dim count As Integer = 0
            For Each item In parameter.Items
                Using cmd As New OleDbCommand(item.SqlStatement, connection, transaction)
                    cmd.Parameters.AddRange(item.Parameters.ToArray())
                    count += cmd.ExecuteNonQuery()
                End Using
            Next
            transaction.Commit()
            Return count
        Catch
            transaction.Rollback()
            Throw
        Finally
            If opened Then connection.Close()
        End Try
    End Function
End Module

''' <summary>SQL statements with their parameters, to be run together in one transaction.</summary>
Public Class OleDbTransactionParameter
    Public ReadOnly Property Items As New List(Of OleDbTransactionParameterItem)

    Public Class OleDbTransactionParameterItem
        Public Property SqlStatement As String
        Public ReadOnly Property Parameters As New List(Of OleDbParameter)
    End Class
End Class
