Imports System.Data.OleDb

''' <summary>
''' One held connection to the library database: OpenDB opens it, DBConnection is handed to
''' commands, CloseDB closes it.
''' </summary>
Partial Public Class Database

    Private _dbConnection As OleDbConnection

    Public ReadOnly Property DBConnection As OleDbConnection
        Get
            Return _dbConnection
        End Get
    End Property

    Public ReadOnly Property DBConnectionState As ConnectionState
        Get
            Return If(_dbConnection Is Nothing, ConnectionState.Closed, _dbConnection.State)
        End Get
    End Property

    Public Function OpenDB() As Boolean
        _dbConnection = GetConnection()
        If _dbConnection Is Nothing Then Return False
        _dbConnection.Open()
        Return True
    End Function

    Public Sub CloseDB()
        If _dbConnection IsNot Nothing Then
            _dbConnection.Close()
            _dbConnection.Dispose()
        End If
    End Sub

End Class
