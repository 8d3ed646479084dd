' Runs every schema upgrade step in a fixed order, 1.1 through 1.7.0 and then the CV45DBUpgrade
' step, each through its own upgrade class. Every step is started unconditionally, and the steps
' shown probe the schema themselves, so the chain can run on each start. The 1.6 and 1.6.1 steps
' first test for a marker column and, when it is absent, copy CVDB.mdb to an unused backup name.
' Boolean results from StartUpgrade are ignored; only exceptions change the flow.
Imports System.IO

Class DbUpgradeAll

    Public Shared Sub UpgradeLibraryServerDataBase()

        ' An exception that escapes any Start call skips every later call and is logged by the
        ' Catch below. The 1.6 and 1.6.1 wrappers catch their own exceptions, so they never stop
        ' the chain.
        Try
            'Caution, the DB upgrade order matters.

            'Upgrade the DB to version 1.1
            StartCV11DBUpgrade()

            'Upgrade the DB to version 1.2
            StartCV12DBUpgrade()

            'Upgrade the DB to version 1.4
            StartCV14DBUpgrade()

            'Upgrade the DB to version 1.5
            StartCV15DBUpgrade()

            'Upgrade the DB to version 1.6
            StartCV16DBUpgrade()

            'Upgrade the DB to version 1.6.1
            StartCV161DBUpgrade()

            'Upgrade the DB to version 1.7.0
            StartCV17DBUpgrade()
            ' Runs last, after the 1.7.0 step has finished or returned False.
            StartCV45DBUpgrade()

        Catch ex As Exception
            ServerLog.Log("Database Upgrade Error: " + ex.ToString)
        End Try


    End Sub

    Private Shared Sub StartCV11DBUpgrade()

        Dim cv11dbupgrade As New CV11DBUpgrade()

        cv11dbupgrade.StartUpgrade()
    End Sub

    Private Shared Sub StartCV12DBUpgrade()

        Dim cv12dbupgrade As New CV12DBUpgrade()

        cv12dbupgrade.StartUpgrade()
    End Sub

    Private Shared Sub StartCV14DBUpgrade()

        Dim cv14dbupgrade As New CV14DBUpgrade()

        cv14dbupgrade.StartUpgrade()
    End Sub

    Private Shared Sub StartCV15DBUpgrade()

        Dim cv15dbupgrade As New CV15DBUpgrade()

        cv15dbupgrade.StartUpgrade()

    End Sub

    Private Shared Sub StartCV16DBUpgrade()

        Try

            Dim cv16dbupgrade As New CV16DBUpgrade()
            Dim dbobj As New Database
            Dim tempDBConn As OleDb.OleDbConnection = dbobj.GetConnection
            ' Stays False unless the check completes and finds the Checksum column absent.
            Dim needUpgrade As Boolean = False

            Try

                tempDBConn.Open()

                'Check if the database has been upgraded to 1_6_0
                'The upgrade started here is an update for 1_6_0
                needUpgrade = Not cv16dbupgrade.EnsureCV_ChecksumExistsInDatabase(tempDBConn)

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Throw
            Finally
                tempDBConn.Close()
            End Try

            ' If opening the connection or running the check fails, the error goes to the outer
            ' handler, and neither the backup nor StartUpgrade runs.
            If needUpgrade = True Then
                ServerLog.Log("Backing up existing version 1.5 database")
                ' Once the plain backup name exists, a numeric suffix is appended. For example,
                ' with "CVDB.mdb.backup" and "CVDB.mdb.backup1" present, the copy goes to
                ' "CVDB.mdb.backup2".
                If File.Exists(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup") Then
                    Dim versionNumber As Integer = 1
                    ' Tries suffixes 1 through 1000 and stops at the first free one. If all 1000
                    ' are taken, no copy is made and the upgrade still runs.
                    For versionNumber = 1 To 1000
                        'Keep trying until the file is not existed
                        If Not File.Exists(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup" & versionNumber.ToString) Then
                            ' File.Copy without the overwrite flag throws when the target exists,
                            ' which is why a free name is found first. A copy failure goes to the
                            ' outer Catch, so StartUpgrade is then skipped.
                            File.Copy(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb", CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup" & versionNumber.ToString)
                            ServerLog.Log("Backup of existing database successful : " & CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup" & versionNumber.ToString)
                            Exit For
                        End If
                    Next
                Else
                    File.Copy(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb", CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup")
                    ServerLog.Log("Backup of existing database successful : " & CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup")
                End If

            End If

            ' Runs whether or not a backup was made, because StartUpgrade probes each column
            ' itself.
            cv16dbupgrade.StartUpgrade()

        Catch ex As Exception
            ServerLog.Log(ex.Message & ex.StackTrace)
        End Try

    End Sub

    Private Shared Sub StartCV161DBUpgrade()

        Try

            Dim cv161dbupgrade As New CV161DBUpgrade()
            Dim dbobj As New Database
            Dim tempDBConn As OleDb.OleDbConnection = dbobj.GetConnection
            Dim needUpgrade As Boolean = False

            Try

                tempDBConn.Open()

                needUpgrade = Not cv161dbupgrade.EnsureCV_ResourceChecksumExistsInDatabase(tempDBConn)

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Throw
            Finally
                tempDBConn.Close()
            End Try

            If needUpgrade = True Then
                ServerLog.Log("Backing up existing version 1.6.0 database")
                If File.Exists(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup") Then
                    Dim versionNumber As Integer = 1
                    ' This Do loop tries the same suffixes, 1 through 1000, as the For loop in
                    ' StartCV16DBUpgrade.
                    Do
                        'Keep trying until the file is not existed
                        If Not File.Exists(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup" & versionNumber.ToString) Then
                            File.Copy(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb", CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup" & versionNumber.ToString)
                            ServerLog.Log("Backup of existing database(1.6.0) successful : " & CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup" & versionNumber.ToString)
                            Exit Do
                        End If
                        versionNumber += 1
                    Loop While (versionNumber <= 1000)
                Else
                    File.Copy(CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb", CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup")
                    ServerLog.Log("Backup of existing database(1.6.0) successful : " & CvLibraryInfo.DatabaseDirPath() & "\CVDB.mdb.backup")
                End If

            End If

            ' As with 1.6, this runs whether or not a backup was needed; a failed backup copy
            ' throws before this line and skips it.
            cv161dbupgrade.StartUpgrade()

        Catch ex As Exception
            ServerLog.Log(ex.Message & ex.StackTrace)
        End Try

    End Sub

    Private Shared Sub StartCV17DBUpgrade()

        Dim cv17dbupgrade As New CV17DBUpgrade()

        cv17dbupgrade.StartUpgrade()
    End Sub

    Private Shared Sub StartCV45DBUpgrade()

        Dim cv45dbUpgrade As New CV45DBUpgrade()

        cv45dbupgrade.StartUpgrade()
    End Sub


End Class
