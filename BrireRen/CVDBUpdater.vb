' Upgrades the application's OleDb database schema in the background, one version at a time.
' update opens the shared connection and reads the stored version through DatabaseVersion. It then
' applies each pending package in its own transaction, writing the new version number before
' committing. Packages receive the updater and run their SQL through its Execute helpers, whose
' commands are all bound to the current transaction. CVDBUpdatePackage1 creates the version table
' and fills in media durations from chapter times.
Imports System.Threading
Imports System.Data.OleDb
Imports System.Data.Common
Public Class CVDBUpdater
    ''' <summary>
    ''' Packages are indexed by the version they upgrade from: index 0 takes version 0 to 1 and
    ''' index 1 takes 1 to 2, so the array length must match CurrentVersion.
    ''' </summary>
    Private _updatePackages As ICVDBUpdatePackage() = New ICVDBUpdatePackage() {New CVDBUpdatePackage1(), New CVDBUpdatePackage2()}
    Private _connection As OleDbConnection = New Database().GetConnection()
    Public Const CurrentVersion As Integer = 2

    Public ReadOnly Property Connection() As OleDbConnection
        Get
            Return _connection
        End Get
    End Property


    Private _dbTx As OleDbTransaction
    ''' <summary>
    ''' OleDb rejects a command on a connection with a pending transaction unless the command
    ''' carries that transaction, so every helper attaches it here; outside update it is Nothing.
    ''' </summary>
    Public Function CreateDbCommand() As OleDbCommand
        Dim cmd As OleDbCommand = Connection.CreateCommand()
        cmd.Transaction = _dbTx
        Return cmd
    End Function

    Private Sub update(ByVal data As Object)
        If Connection Is Nothing Then Return


        Try
            Connection.Open()


            ' The bounds are evaluated once, with the connection open. Example: with no
            ' CV_DBVERSION table DatabaseVersion is 0, so packages 0 and 1 run and the stored
            ' version ends at 2; at version 2 the loop body never runs.
            For version As Integer = DatabaseVersion To CurrentVersion - 1
                _dbTx = Connection.BeginTransaction()
                Try
                    _updatePackages(version).Update(Me)
                    ExecuteNoQuery("Update CV_DBVersion set version = " & version + 1)
                    _dbTx.Commit()
                Catch ex As Exception
                    ' Only the failing step is rolled back; the rethrow stops the loop, so
                    ' versions committed earlier stay and a later run resumes from there.
                    _dbTx.Rollback()
                    Throw
                Finally
                    _dbTx.Dispose()
                    _dbTx = Nothing
                End Try
            Next


        Catch ex As Exception
            ServerLog.Log("Database update error: " + ex.ToString())
        Finally

            Connection.Close()

        End Try

    End Sub
    
    Public Sub update()
        ' The caller returns at once, and errors surface only in the server log.
        ThreadPool.QueueUserWorkItem(AddressOf update)
    End Sub

    Public ReadOnly Property DatabaseVersion As Integer
        Get
            ' A missing version table yields 0, which is how an unversioned database selects the
            ' first package.
            If (From r As DataRow In Connection.GetSchema("Tables").Rows Where r("Table_Name").ToString().ToUpper() = "CV_DBVERSION").SingleOrDefault IsNot Nothing Then
                Return ExecuteScalar("SELECT VERSION FROM CV_DBVERSION")
            End If
            Return 0
        End Get
    End Property

    Public Sub ExecuteNoQuery(ByVal commandText As String)
        Dim cmd As OleDbCommand = CreateDbCommand()
        Try
            cmd.CommandText = commandText
            cmd.ExecuteNonQuery()
        Finally
            cmd.Dispose()
        End Try
    End Sub

    Public Function ExecuteScalar(ByVal commandText As String) As Object
        Dim cmd As OleDbCommand = CreateDbCommand()
        Try
            cmd.CommandText = commandText
            Return cmd.ExecuteScalar()
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function ExecuteQuery(ByVal commandText As String) As DataTable
        Dim cmd As OleDbCommand = CreateDbCommand()
        Try
            cmd.CommandText = commandText
            Dim datareader As OleDbDataReader = cmd.ExecuteReader()

            Dim table As New DataTable()
            table.Load(datareader)
            Return table
        Finally
            cmd.Dispose()
        End Try
    End Function

End Class

Public Class CVDBUpdatePackage1
    Implements ICVDBUpdatePackage

    Public Sub Update(ByVal updater As CVDBUpdater) Implements ICVDBUpdatePackage.Update
        ' The row starts at 0; the updater sets it to 1 after this package, inside the same
        ' transaction.
        updater.ExecuteNoQuery("CREATE TABLE CV_DBVERSION (VERSION INTEGER)")
        updater.ExecuteNoQuery("INSERT INTO CV_DBVERSION VALUES(0)")

        ' update the videoes duration
        updater.ExecuteNoQuery("UPDATE CV_VIDEOS SET DURATION = ''")
        Dim videoIds As DataTable = updater.ExecuteQuery("SELECT DISTINCT(VIDEOID) FROM CV_VIDEOCHAPTERS")
        ' Each distinct video id gets the sum of its chapter times as readable text; videos
        ' without chapters keep the empty duration set above.
        For Each videoId As Integer In From row In videoIds.Rows Select row(0)

            Dim totaltime As Object = updater.ExecuteScalar("SELECT SUM(CHAPTERTIME) FROM CV_VIDEOCHAPTERS WHERE VIDEOID = " & videoId)

            ' A SUM over only null chapter times gives DBNull, which becomes 0 here.
            Dim duration As Integer = IIf(TypeOf totaltime Is DBNull, 0, totaltime)
            updater.ExecuteNoQuery("Update CV_VIDEOS SET DURATION = '" & ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(duration) & "' WHERE ID = " & videoId)
            
        Next


        ' update the audios duration
        videoIds  = updater.ExecuteQuery("SELECT DISTINCT(AUDIOID) FROM CV_AUDIOCHAPTERS")
        For Each videoId As Integer In From row In videoIds.Rows Select row(0)

            Dim totaltime As Object = updater.ExecuteScalar("SELECT SUM(CHAPTERTIME) FROM CV_AUDIOCHAPTERS WHERE AUDIOID = " & videoId)
            Dim duration As Integer = IIf(TypeOf totaltime Is DBNull, 0, totaltime)

            updater.ExecuteNoQuery("UPDATE CV_VIDEOS SET DURATION = '" & ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(duration) & "' WHERE ID = " & videoId)
        Next


        
    End Sub


End Class
