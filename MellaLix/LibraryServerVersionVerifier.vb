Imports System.IO
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports System.Reflection
Imports System.Diagnostics

''' <summary>
''' Verify the version of the Library.mdb
''' </summary>
Friend Class LibraryServerVersionVerifier

    ''' <summary>
    ''' Current compatible library server version
    ''' </summary>
    Public Const COMPATIBLE_SERVER_VERSION As String = "1.8.0.8"

    ''' <summary>
    ''' The Library Server service's file name.
    ''' We assume that the file name never changes.
    ''' Otherwise, this file name must be changed.
    ''' </summary>
    Private Const SERVER_SERVICE_COMPONENT_NAME As String = "BrireRen.exe"

    ''' <summary>
    ''' Private member for the Library MDB file path
    ''' </summary>
    Private strDbFilePath As String

    ''' <summary>
    ''' Get/Set value for the Library MDB file path
    ''' </summary>
    Public Property LibraryDatabaseFilePath() As String
        Get
            Return strDbFilePath
        End Get
        Set(ByVal value As String)
            strDbFilePath = value
        End Set
    End Property

    Public Sub New()
        strDbFilePath = Nothing
    End Sub

    Public Sub New(ByVal lpStrDbFilePath As String)
        Me.New()
        strDbFilePath = lpStrDbFilePath
    End Sub

    ''' <summary>
    ''' Describes the tool relative to the server service. Newer means the tool's version is the
    ''' higher one. Unknown is returned when the database holds no server version.
    ''' </summary>
    Public Enum LibraryManagerVersionStatus
        Unknown = 0
        Newer = 1
        Older = 2
        Same = 3
    End Enum

    ''' <summary>
    ''' Backward compatible method
    ''' </summary>
    ''' <param name="lpStrCurrentServerVersion">server version</param>
    ''' <param name="lpStrCompatibleServerVersion">compatible version</param>
    ''' <returns>True if the server version is compatible with the library manager. Otherwise, returns false.</returns>
    Public Function Compatible(ByRef lpStrCurrentServerVersion As String, _
                               ByRef lpStrCompatibleServerVersion As String) As Boolean

        ' The parameter is ByRef, so the caller's variable receives the default compatible version
        ' when it passes Nothing or an empty string.
        If String.IsNullOrEmpty(lpStrCompatibleServerVersion) Then
            lpStrCompatibleServerVersion = COMPATIBLE_SERVER_VERSION
        End If

        ' Returns before the current version is read, so the caller's first argument keeps
        ' whatever it held.
        If VersionTableExists() = False Then
            Return False
        End If

        lpStrCurrentServerVersion = GetServerVersion()

        ' True when the recorded server version is at least the compatible one, compared part by
        ' part. A missing or empty recorded version sorts below any non-empty version, so the
        ' result is False.
        Return (CompareVersion(lpStrCurrentServerVersion, lpStrCompatibleServerVersion) >= 0)

    End Function

    ''' <summary>
    ''' Indicate the relationship between the server and Library version
    ''' </summary>
    ''' <param name="libraryManagerVersion">Library Manager version.</param>
    ''' <param name="libraryServerServiceVersion">Library Server Service version.</param>
    ''' <returns>The relationship status between the Library manager and server.
    ''' </returns>
    Public Function CheckCompatibility( _
        ByRef libraryManagerVersion As String, _
        ByRef libraryServerServiceVersion As String) As LibraryManagerVersionStatus

        Dim result As LibraryManagerVersionStatus = LibraryManagerVersionStatus.Unknown
        Dim strServerVersion As String = Nothing
        Dim versionLibManager As Version = GetLibraryManagerVersion()
        Dim versionLibManagerMajorMinorBuild As New System.Version _
            (versionLibManager.Major, versionLibManager.Minor, versionLibManager.Build)

        ' Always save the Library Manager version string in major.monior.build
        libraryManagerVersion = String.Format("{0}.{1}.{2}", _
                                              versionLibManagerMajorMinorBuild.Major, _
                                              versionLibManagerMajorMinorBuild.Minor, _
                                              versionLibManagerMajorMinorBuild.Build)

        ' Cleared first so every Unknown return leaves the caller with Nothing here.
        libraryServerServiceVersion = Nothing

        ' Check if the version table is present
        If VersionTableExists() = False Then

            ' Not yet. This database doesn't yet have the version information.'
            Return result

        End If

        ' Get the version from the database.
        ' It is possible that it returns empty string 
        ' even after the Versions table exists.
        strServerVersion = GetServerVersion()

        If String.IsNullOrEmpty(strServerVersion) Then
            Return result
        End If

        ' Throws if the stored string is not a version with at least three numeric parts. Nothing
        ' in this method catches it.
        Dim versionLibServerService As New System.Version(strServerVersion)
        Dim versionLibServerServiceMajorMinorBuild As New System.Version _
            (versionLibServerService.Major, versionLibServerService.Minor, versionLibServerService.Build)

        ' Always save the Library Server version string in major.monior.build of build 
        libraryServerServiceVersion = String.Format("{0}.{1}.{2}", _
                                                      versionLibServerServiceMajorMinorBuild.Major, _
                                                      versionLibServerServiceMajorMinorBuild.Minor, _
                                                      versionLibServerServiceMajorMinorBuild.Build)


        ' Version operators compare component by component, so exactly one branch matches. Unknown
        ' survives only through the early returns.
        If versionLibManagerMajorMinorBuild = versionLibServerServiceMajorMinorBuild Then
            result = LibraryManagerVersionStatus.Same
        ElseIf versionLibManagerMajorMinorBuild > versionLibServerServiceMajorMinorBuild Then
            result = LibraryManagerVersionStatus.Newer
        ElseIf versionLibManagerMajorMinorBuild < versionLibServerServiceMajorMinorBuild Then
            result = LibraryManagerVersionStatus.Older
        End If

        Return result

    End Function

    ''' <summary>
    ''' Determine if the Versions table is present
    ''' </summary>
    ''' <returns>True if the Versions table is present, otherwise returns false.</returns>
    Private Function VersionTableExists() As Boolean

        ' Backward compatible code
        Dim db As Database = New Database(If(strDbFilePath, LibraryDatabasePath))

        Using connDb As OleDbConnection = db.GetConnection()

            connDb.Open()

            ' Lists all tables in the database. The DataTable stays usable after the connection is
            ' closed below.
            Dim schemaTbl As DataTable = connDb.GetSchema("tables")

            connDb.Close()

            If schemaTbl IsNot Nothing _
                AndAlso schemaTbl.Rows.Count > 0 Then

                For Each row As DataRow In schemaTbl.Rows

                    If Not (TypeOf row("TABLE_NAME") Is DBNull) _
                        AndAlso TypeOf row("TABLE_NAME") Is String Then

                        ' check if the CV_Versions table is present
                        If CStr(row("TABLE_NAME")) = "CV_Versions" Then
                            Return True
                        End If

                    End If

                Next

            End If

        End Using

        ' We cannot find the Versions table
        Return False

    End Function

    ''' <summary>
    ''' Get the latest Library Server version
    ''' </summary>
    ''' <returns>The latest Library Server version</returns>
    Private Function GetServerVersion() As String

        ' The value to return.
        Dim libraryServerVer As String = Nothing
        ' Backward compatible code
        Dim db As Database = New Database(If(strDbFilePath, LibraryDatabasePath))

        Using connDb As OleDbConnection = db.GetConnection()

            ' Takes the row with the highest ID for the service component. That is the most
            ' recently added record, which need not be the highest version number.
            Dim sqlGetServerVersion As String = String.Format( _
            "SELECT Version FROM CV_Versions WHERE ID IN (SELECT MAX(ID) FROM CV_Versions WHERE Component='{0}');", SERVER_SERVICE_COMPONENT_NAME)

            Using comm As OleDbCommand = New OleDbCommand(sqlGetServerVersion, connDb)

                connDb.Open()
                ' Nothing when no row matches. The callers treat this as no version recorded.
                Dim result As Object = comm.ExecuteScalar()

                If Not (result Is Nothing) AndAlso Not (TypeOf result Is DBNull) Then
                    libraryServerVer = CStr(result).Trim()
                End If

            End Using

        End Using

        Return libraryServerVer

    End Function

    ''' <summary>
    ''' Compare two version strings.
    ''' </summary>
    ''' <param name="strVersion1">Version string to be compared</param>
    ''' <param name="strVersion2">Another version string to be compared</param>
    ''' <returns>
    ''' Return -1 if the strVersion1 &lt; strVersion2
    ''' Return  0 if the strVersion1 = strVersion2
    ''' Return  1 if the strVersion1 > strVersion2
    ''' </returns>
    Private Function CompareVersion(ByVal strVersion1 As String, ByVal strVersion2 As String) As Integer

        ' Empty or missing versions sort below any non-empty version, and two empty ones are
        ' equal.
        If String.IsNullOrEmpty(strVersion1) Then

            If Not String.IsNullOrEmpty(strVersion2) Then
                Return -1
            Else
                Return 0
            End If

        Else

            If String.IsNullOrEmpty(strVersion2) Then
                Return 1
            End If

        End If

        Dim parts1() As String = strVersion1.Split("."c)
        Dim parts2() As String = strVersion2.Split("."c)
        Dim i As Integer = 0

        If parts1.Length = 0 AndAlso parts2.Length = 0 Then
            Return 0
        ElseIf parts1.Length = 0 AndAlso parts2.Length > 0 Then
            Return -1
        ElseIf parts1.Length > 0 AndAlso parts2.Length = 0 Then
            Return 1
        Else

            ' Loops over the longer list and counts missing parts as zero, so 1.8 equals 1.8.0.0.
            If parts1.Length < parts2.Length Then
                i = parts2.Length

            Else
                i = parts1.Length

            End If

            For index As Integer = 0 To i - 1

                Dim part1 As Integer = 0
                Dim part2 As Integer = 0

                If index < parts1.Length Then
                    ' Each part must convert with CInt, and a non-numeric or empty part raises
                    ' InvalidCastException.
                    part1 = CInt(parts1(index))
                End If

                If index < parts2.Length Then
                    part2 = CInt(parts2(index))
                End If

                If part1 > part2 Then
                    Return 1
                ElseIf part1 < part2 Then
                    Return -1
                End If

            Next

            Return 0

        End If

    End Function

    ''' <summary>
    ''' Get Library Manager Version from its own assebmly.
    ''' </summary>
    ''' <returns>The version of the Library Manager.</returns>
    Private Function GetLibraryManagerVersion() As System.Version
        ' Reads the product version of the executable that started the process, not of this
        ' assembly.
        Dim libraryManagerVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetEntryAssembly.Location)
        Return New System.Version(libraryManagerVersion.ProductVersion)
    End Function

End Class
