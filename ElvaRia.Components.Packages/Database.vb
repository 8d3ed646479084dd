Imports System
Imports System.IO
Imports System.Data.OleDb
Imports System.ComponentModel.Component
Imports System.Windows.Forms

Public Class Database 

    Private databasePath As String = "another string"

    Public Sub New()

    End Sub

    Public Sub New(ByVal dbPath As String)
        databasePath = dbPath
    End Sub

    Function GetConnection() As OleDbConnection

        If Not System.IO.File.Exists(databasePath) Then
            MsgBox("ElvaRia Library could not locate the library database. Error: -1150" + vbCr + vbCr + "It should be located at: " + vbCr + databasePath + vbCr + vbCr + "Please report this error to your system administrator." + vbCr + vbCr + "For more information please visit http://www.vendor.example/support/", MsgBoxStyle.Critical, "ElvaRia Library")
            Return Nothing
        End If

        ' setup connection with the library database
        Return New OleDbConnection(GetConnectionString)
    End Function

    Function GetConnectionString() As String

        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath & ";Persist Security Info=False"
    End Function

    Function Execute(ByVal query As String) As Boolean

        Dim cn As OleDbConnection = GetConnection()
        If cn Is Nothing Then
            Return False
        End If

        ' create command
        Dim Command As New OleDbCommand(query, cn)

        ' create a new connection object and open connection
        Command.Connection = New OleDbConnection(GetConnectionString)
        Command.Connection.Open()

        ' run query
        Try
            Command.ExecuteNonQuery()
        Finally
            ' close connection
            Command.Connection.Close()
        End Try

        Return True
    End Function

    Function OpenWithCheck(ByVal cn As OleDbConnection) As Boolean
        ' open connection

        cn.Open()

        ' check connection
        If Not cn.State = ConnectionState.Open Then
            MsgBox("ElvaRia Library could not connect to the library database. Error: -1100" + vbCr + vbCr + "Please contact your system administrator", MsgBoxStyle.Critical, "ElvaRia Library")
            Return False
        End If

        Return True
    End Function

    Function CheckState(ByVal cn As OleDbConnection) As Boolean
        Try
            ' check connection
            If cn.State = ConnectionState.Open Then
                Return True
            Else

                Return False
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function

    Function isDatabaseEmpty() As Boolean
        Try
            Dim cn As OleDbConnection = GetConnection()
            Dim isEmpty As Boolean = True

            Dim query As String = "SELECT count(*) AS totalChapters FROM CV_VideoChapters;"
            cn.Open()

            Dim da As New OleDbDataAdapter
            Dim ds As New DataSet
            Dim dt As DataTable

            Dim cmd As New OleDbCommand(query, cn)
            cmd.CommandTimeout = 30
            da.SelectCommand = cmd

            Try
                da.Fill(ds, "Chapters")
            Catch
                cn.Close()
                Throw
            End Try
            dt = ds.Tables("Chapters")

            Try
                Dim totalChapters As Integer = dt.Rows(0)(0)
                If totalChapters > 0 Then
                    isEmpty = False
                End If
            Catch ex As Exception

            End Try

            ds.Dispose()

            da.Dispose()

            ' close connection
            cmd.Connection.Close()

            Return isEmpty
        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Function getPermissionValueOfCategory(ByVal categoryID As Integer) As Integer
        Try
            Dim result As Integer = 0

            Dim cn As OleDbConnection = GetConnection()
            If cn Is Nothing Then
                Return 0
            End If

            Dim cmd As New OleDbCommand("SELECT PermissionValue from CV_Categories WHERE ID=@ID", cn)

            cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.VarChar))
            cmd.Parameters("@ID").Value = categoryID

            cmd.Connection.Open()
            Try
                result = cmd.ExecuteScalar()
            Finally
                cmd.Connection.Close()
            End Try

            Return result

        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
