' Opens the library database through the Jet OLE DB 4.0 provider and runs queries against it.
' There are two connection styles. GetDataOC and ExecuteScalar open and close the shared DBCn
' field through OpenDB and CloseDB on each call. GetData and openWithCheck work on a connection
' the caller supplies, usually from GetConnection. OpenDB logs open failures with a fixed
' identifier rather than throwing them.
Imports System.Data.OleDb
Imports System.IO

Public Class Database
    Private databasePath As String
    ''' <summary>
    ''' OpenDB replaces this connection on each call, so overlapping calls on one instance share and
    ''' close the same object.
    ''' </summary>
    Private DBCn As OleDbConnection

    Sub New()
        databasePath = ""
    End Sub

    Sub New(ByVal dbPath As String)
        databasePath = dbPath
    End Sub

    Public Function GetConnection() As OleDbConnection
        ' A missing file raises FileNotFoundException before any provider error can occur. The
        ' returned connection is still closed and belongs to the caller.
        If Not File.Exists(databasePath) Then
            Throw New FileNotFoundException(String.Format("Cannot find library database {0}", databasePath))
        End If

        Return New OleDbConnection(getConnectionString())
    End Function

    Public Function getConnectionString() As String
        Dim connStr As String

        connStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath & ";Persist Security Info=False"

        Return connStr
    End Function

    Function openWithCheck(ByVal cn As OleDbConnection) As Boolean
        cn.Open()
        ' Logs and returns False if the connection is not open after the attempt.
        If cn.State <> ConnectionState.Open Then
            FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, "ElvaRia Backup Utility could not connect to ElvaRia database.", "{54DD65F9-A4DA-45B7-AEA7-6EC55AF85F80}")
            Return False
        End If
        Return True
    End Function

    Public Overloads Function checkState(ByVal cn As OleDbConnection) As Boolean
        Try

            If cn.State = ConnectionState.Open Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when CV_VideoChapters has no rows. It also returns True when the database
    ''' cannot be reached or queried, so the result does not separate an empty table from a failure.
    ''' </summary>
    Public Function isDatabaseEmpty() As Boolean
        Dim cn As OleDbConnection = Nothing
        Try
            cn = GetConnection()
            Dim found As Boolean = True
            Dim countQuery As String = "SELECT count(*) AS totalChapters FROM CV_VideoChapters;"
            Dim cmd As OleDbCommand
            cn.Open()
            cmd = New OleDbCommand(countQuery, cn)
            cmd.CommandTimeout = 30

            'Get all the data into the datasets
            Dim DA As New OleDbDataAdapter()
            DA.SelectCommand = cmd
            Dim DS As New DataSet()
            DA.Fill(DS, "Chapters")
            Dim DT As DataTable = DS.Tables("Chapters")
            Dim countColumn As Integer
            ' If the count cannot be read or converted, found stays True and the table counts as
            ' empty. For example, a count of 5 sets found to False.
            Try
                countColumn = CInt(DT.Rows(0).Item(0))
                If countColumn > 0 Then
                    found = False
                End If
            Catch ex As Exception
            End Try

            DS.Dispose()
            DA.Dispose()
            cmd.Connection.Close()
            Return found

        Catch ex As Exception
            ' Only this path disposes the connection; the success path closes it through the
            ' command.
            If cn IsNot Nothing Then cn.Dispose()
            Return True
        End Try
    End Function

    Public Function GetDataOC(ByVal query As String, ByVal table As String) As DataSet
        Dim DS As New DataSet()
        OpenDB()
        Dim cmd As New OleDbCommand(query, DBCn)
        cmd.CommandTimeout = 30
        Dim DA As New OleDbDataAdapter()
        DA.SelectCommand = cmd
        Try
            DA.Fill(DS, table)
        Finally
            CloseDB()
        End Try
        Return DS
    End Function

    Public Function ExecuteScalar(ByVal sql As String) As Integer
        Dim ret As Integer = 0
        Try
            OpenDB()
            Using cmd As New System.Data.OleDb.OleDbCommand(sql, DBCn)
                Dim obj As Object = cmd.ExecuteScalar()
                If obj IsNot Nothing Then
                    If TypeOf obj Is Integer Then
                        ret = CInt(obj)
                    Else
                        ' Non-Integer results are parsed from their text. A value printing as "7"
                        ' gives 7, while "7.5" fails to parse and gives 0. A null result also
                        ' returns 0.
                        Integer.TryParse(obj.ToString(), ret)
                    End If
                End If
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            CloseDB()
        End Try
        Return ret
    End Function

    Public Function GetData(ByVal query As String, ByVal table As String, ByVal Cn As OleDbConnection) As DataSet
        Dim DS As New DataSet()

        Dim cmd As New OleDbCommand(query, Cn)
        cmd.CommandTimeout = 30
        Dim DA As New OleDbDataAdapter()
        DA.SelectCommand = cmd
        ' Fill opens Cn if it is closed and closes it again afterwards, so the caller keeps
        ' ownership of the connection.
        DA.Fill(DS, table)

        Return DS
    End Function

    Public Function OpenDB() As Boolean
        Try
            DBCn = GetConnection()
            DBCn.Open()
        Catch ex As Exception
            ' Errors are logged rather than thrown, and the caller gets False.
            FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, "ElvaRia Backup Utility was unable to open ElvaRia database.", "{007779F8-A1F9-4BAD-AEC8-6930E070B304}")
            Return False
        End Try


        Return True
    End Function

    Public Sub CloseDB()
        Try
            If DBCn IsNot Nothing Then
                DBCn.Close()
                DBCn.Dispose()
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
