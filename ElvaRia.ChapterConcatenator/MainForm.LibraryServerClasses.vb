' Checks whether a library database's recorded server-service version fits this program, keeps a
' shared keyed registry of IServiceProvider objects, and holds the state of one video in a merge.
' LibraryServerVersionVerifier opens the database at its own path, or at
' MainForm.LibraryDatabasePath when that path is Nothing. It first confirms that a CV_Versions
' table exists, then reads the newest Version row for the server component. It compares that value
' part by part against a minimum (Compatible), or as three parts against the entry assembly's
' product version (CheckCompatibility). LibraryServiceProviders wraps every dictionary access in
' ThreadSafeAccessor acquire and return calls on one shared token, while CVVideoBinding carries
' the title, record, merge status and failure or log data for one video.
Imports System.IO
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Upload.Components
Imports ElvaRia.Base
Imports FenviNor
Imports ElvaRia.Data.Local
Imports System.Text
Imports ElvaRia.Exchange.Components
Imports System.Reflection
Imports ElvaRia.Components.MediaEditor.Srt
Imports System.ComponentModel
Imports System.Media
Imports System.Web.Services
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.Api.Client
Imports ZalroNex
Imports ElvaRia.Options

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IProgressMonitor, IServiceProvider

End Class


''' <summary>
''' Each check opens its own connection, so LibraryDatabaseFilePath can be changed between calls and
''' the next check uses the new path.
''' </summary>
Friend Class LibraryServerVersionVerifier
    Public Const COMPATIBLE_SERVER_VERSION As String = "1.8.0.8"
    ''' <summary>
    ''' Matched against the Component column of CV_Versions to select the server-service rows.
    ''' </summary>
    Private Const SERVER_SERVICE_COMPONENT_NAME As String = "BrireRen.exe"

    Private strDbFilePath As String

    Public Property LibraryDatabaseFilePath As String
        Get
            Return strDbFilePath
        End Get
        Set(value As String)
            strDbFilePath = value
        End Set
    End Property

    Public Sub New()
        strDbFilePath = Nothing
    End Sub

    Public Sub New(lpStrDbFilePath As String)
        Me.New()
        strDbFilePath = lpStrDbFilePath
    End Sub

    ''' <summary>
    ''' This method is obsoleted, and it is replaced by CheckCompatibility method.
    ''' </summary>
    ''' <param name="lpStrCurrentServerVersion"></param>
    ''' <param name="lpStrCompatibleServerVersion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Compatible(ByRef lpStrCurrentServerVersion As String, ByRef lpStrCompatibleServerVersion As String) As Boolean
        'If lpStrCompatibleServerVersion is specified as not null or empty, then the method will see whether
        'current server service version is compatible with the said compatible server service version. If yes
        'then true is returned, otherwise false is returned. If character strings are passed to the method
        'via the lpStrCompatibleServerVersion parameter, they are also the character strings that the method
        'returns via lpStrCompatibleServerVersion.
        'If lpStrCompatibleServerVersion is specified as null or empty, then it will be set to the default
        'compatible server service version character string. If current server service version is compatible
        'with the default compatible sever service version, then true is returned, otherwise false is returned
        'The default compatible sever service version character string is returned to the caller via 
        'lpStrCompatibleServerVersion (meaning its value will be assigned to the original lpStrCompatibleServerVersion).
        'Similarly to lpStrCompatibleServerVersion parameter, if lpStrCurrentServerVersion is specified as null or
        'empty, then it will be set to the current server service version and returned to the caller via
        'lpStrCurrentServerVersion. Otherwise, it is just returned as is.

        If String.IsNullOrEmpty(lpStrCompatibleServerVersion) Then
            ' The parameter is ByRef, so the caller sees the default value after the call.
            lpStrCompatibleServerVersion = COMPATIBLE_SERVER_VERSION
        End If

        ' When the table is missing, the result is False and lpStrCurrentServerVersion keeps
        ' whatever the caller passed.
        If Not VersionTableExists() Then
            Return False
        End If

        ' Once the table exists, the caller's value is replaced by the database value, which is
        ' Nothing when no matching row exists.
        lpStrCurrentServerVersion = GetServerVersion()

        ' CompareVersion ranks Nothing or empty below any non-empty string, so a missing server
        ' version yields False.
        Return CompareVersion(lpStrCurrentServerVersion, lpStrCompatibleServerVersion) >= 0
    End Function

    Public Function CheckCompatibility(ByRef libraryManagerVersion As String, ByRef libraryServerServiceVersion As String) As LibraryManagerVersionStatus
        Dim dvBinLibraryManagerVer As System.Version = Nothing, dvBinLibraryServerServiceVer As System.Version = Nothing
        Dim dvLibraryManagerVer As System.Version = Nothing, dvLibraryServerServiceVer As System.Version = Nothing
        Dim retLibraryManagerVerStatus As LibraryManagerVersionStatus = LibraryManagerVersionStatus.Unknown
        Dim strLibraryServerServiceVer As String = Nothing


        dvBinLibraryManagerVer = GetLibraryManagerVersion()

        dvLibraryManagerVer = New System.Version(dvBinLibraryManagerVer.Major, dvBinLibraryManagerVer.Minor, dvBinLibraryManagerVer.Build)
        libraryManagerVersion = String.Format("{0}.{1}.{2}", dvLibraryManagerVer.Major, dvLibraryManagerVer.Minor, dvLibraryManagerVer.Build)
        ' Cleared first, so every Unknown result returns Nothing for the server version.
        libraryServerServiceVersion = Nothing

        ' Unknown is returned both when the table is missing and when no version row is found.
        If Not VersionTableExists() Then
            Return retLibraryManagerVerStatus
        End If

        strLibraryServerServiceVer = GetServerVersion()
        If String.IsNullOrEmpty(strLibraryServerServiceVer) Then
            Return retLibraryManagerVerStatus
        End If

        ' System.Version parses the text and needs two to four numeric parts.
        dvBinLibraryServerServiceVer = New System.Version(strLibraryServerServiceVer)
        dvLibraryServerServiceVer = New System.Version(dvBinLibraryServerServiceVer.Major, dvBinLibraryServerServiceVer.Minor, dvBinLibraryServerServiceVer.Build)
        libraryServerServiceVersion = String.Format("{0}.{1}.{2}", dvLibraryServerServiceVer.Major, dvLibraryServerServiceVer.Minor, dvLibraryServerServiceVer.Build)

        ' System.Version operators compare Major, then Minor, then Build, so Newer means the
        ' running manager is ahead of the version recorded for the server.
        If dvLibraryManagerVer = dvLibraryServerServiceVer Then
            retLibraryManagerVerStatus = LibraryManagerVersionStatus.Same
        ElseIf dvLibraryManagerVer > dvLibraryServerServiceVer Then
            retLibraryManagerVerStatus = LibraryManagerVersionStatus.Newer
        ElseIf dvLibraryManagerVer < dvLibraryServerServiceVer Then
            retLibraryManagerVerStatus = LibraryManagerVersionStatus.Older
        End If

        Return retLibraryManagerVerStatus
    End Function

    ''' <summary>
    ''' Check existence of Version table in the specified library database
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function VersionTableExists() As Boolean
        Dim objDbConHelper As Database = New Database(If(strDbFilePath, MainForm.LibraryDatabasePath))

        Using dbConnection As System.Data.OleDb.OleDbConnection = objDbConHelper.GetConnection()
            Dim dbTables As DataTable, dbVeriTbl As DataRow

            ' The connection is closed as soon as the table list is read, because nothing else is
            ' queried. Using still disposes it on the early Return below.
            dbConnection.Open()
            dbTables = dbConnection.GetSchema("tables")
            dbConnection.Close()

            If dbTables IsNot Nothing AndAlso dbTables.Rows.Count > 0 Then
                For Each dbVeriTbl In dbTables.Rows
                    ' Rows with a null name are skipped, and the match against "CV_Versions" is an
                    ' exact, case-sensitive string comparison.
                    If Not TypeOf dbVeriTbl("TABLE_NAME") Is DBNull AndAlso TypeOf dbVeriTbl("TABLE_NAME") Is String Then
                        If CType(dbVeriTbl("TABLE_NAME"), String) = "CV_Versions" Then
                            Return True
                        End If
                    End If
                Next
            End If
        End Using

        Return False
    End Function

    Private Function GetServerVersion() As String
        Dim strCurrentServerVersion As String = Nothing
        Dim objDbConHelper As Database = New Database(If(strDbFilePath, MainForm.LibraryDatabasePath))

        Using dbConnection As System.Data.OleDb.OleDbConnection = objDbConHelper.GetConnection()
            ' The subquery takes the highest ID among the component's rows, so the most recently
            ' inserted record wins, not the highest version string.
            Dim strQueryVersion As String = String.Format("SELECT Version FROM CV_Versions WHERE ID IN (SELECT MAX(ID) FROM CV_Versions WHERE Component='{0}');", SERVER_SERVICE_COMPONENT_NAME)

            Using getVersionCmd As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(strQueryVersion, dbConnection)
                Dim objVersionFromServer As Object = Nothing

                dbConnection.Open()
                objVersionFromServer = getVersionCmd.ExecuteScalar()
                ' ExecuteScalar gives Nothing when there are no rows and DBNull when the column is
                ' null. Both cases leave the result as Nothing.
                If objVersionFromServer IsNot Nothing AndAlso Not TypeOf objVersionFromServer Is DBNull Then
                    strCurrentServerVersion = CType(objVersionFromServer, String).Trim()
                End If

            End Using
        End Using

        Return strCurrentServerVersion
    End Function

    Private Function CompareVersion(strVersion1 As String, strVersion2 As String) As Integer
        Dim positiveVersionStrArray As String(), versionStrArray As String()
        Dim nVerArrayLen As Integer, positiveVerNumValue As Integer, verNumValue As Integer

        If String.IsNullOrEmpty(strVersion1) Then
            If String.IsNullOrEmpty(strVersion2) Then
                Return 0
            Else
                Return -1
            End If
        Else
            If String.IsNullOrEmpty(strVersion2) Then
                Return 1
            End If
        End If

        positiveVersionStrArray = strVersion1.Split("."c)
        versionStrArray = strVersion2.Split("."c)
        nVerArrayLen = 0

        If positiveVersionStrArray.Length = 0 AndAlso versionStrArray.Length = 0 Then
            Return 0
        ElseIf positiveVersionStrArray.Length = 0 AndAlso versionStrArray.Length > 0 Then
            Return -1
        ElseIf positiveVersionStrArray.Length > 0 AndAlso versionStrArray.Length = 0 Then
            Return 1
        End If

        If positiveVersionStrArray.Length < versionStrArray.Length Then
            nVerArrayLen = versionStrArray.Length
        Else
            nVerArrayLen = positiveVersionStrArray.Length
        End If

        For idxVerStr As Integer = 0 To (nVerArrayLen - 1)
            positiveVerNumValue = 0
            verNumValue = 0

            If idxVerStr < positiveVersionStrArray.Length Then
                ' Each part must be numeric text, or the conversion to Integer throws.
                positiveVerNumValue = CType(positiveVersionStrArray(idxVerStr), Integer)
            End If
            If idxVerStr < versionStrArray.Length Then
                verNumValue = CType(versionStrArray(idxVerStr), Integer)
            End If

            If positiveVerNumValue > verNumValue Then
                Return 1
            ElseIf positiveVerNumValue < verNumValue Then
                Return -1
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Reads the file ProductVersion of the entry executable, not its assembly version. That text
    ''' must parse as a System.Version.
    ''' </summary>
    Private Function GetLibraryManagerVersion() As System.Version
        Dim myAsmbly As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
        Dim myFileVerInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(myAsmbly.Location)

        Return New System.Version(myFileVerInfo.ProductVersion)
    End Function

    ''' <summary>
    ''' Unknown is the first member and so the default value, which CheckCompatibility returns
    ''' whenever it cannot read both versions.
    ''' </summary>
    Public Enum LibraryManagerVersionStatus
        Unknown
        Newer
        Older
        Same
    End Enum

End Class


Friend Class LibraryServiceProviders
    Public Const LIBRARY_COMPONENT_SERVICE_PROVIDER_KEY As String = "{D1ACA5EE-031C-41FD-99D4-7F83E547BEC1}"

    ''' <summary>
    ''' Passed to ThreadSafeAccessor by every method around each dictionary access.
    ''' </summary>
    Private Shared dataAccessToken As Integer = 0
    Private Shared serviceProviders As Dictionary(Of String, IServiceProvider)

    ''' <summary>
    ''' Returns Nothing for an unknown key. The Finally block releases access even after the Return
    ''' inside Try.
    ''' </summary>
    Public Shared Function GetServiceProvider(key As String) As IServiceProvider
        Try
            ThreadSafeAccessor.AcquireAccess(dataAccessToken)
            If serviceProviders.ContainsKey(key) Then
                Return serviceProviders.Item(key)
            End If
            Return Nothing
        Finally
            ThreadSafeAccessor.ReturnAccess(dataAccessToken)
        End Try
    End Function
    ''' <summary>
    ''' A duplicate key throws and leaves the existing entry in place, and access is still returned
    ''' in Finally.
    ''' </summary>
    Public Shared Sub AddServiceProvider(key As String, parentProvider As IServiceProvider)
        Try
            ThreadSafeAccessor.AcquireAccess(dataAccessToken)
            If serviceProviders.ContainsKey(key) Then
                Throw New Exception("Key already exists.")
            End If
            serviceProviders.Add(key, parentProvider)
        Finally
            ThreadSafeAccessor.ReturnAccess(dataAccessToken)
        End Try
    End Sub
    ''' <summary>
    ''' Removing a key that is not present does nothing.
    ''' </summary>
    Public Shared Sub RemoveServiceProvider(key As String)
        Try
            ThreadSafeAccessor.AcquireAccess(dataAccessToken)
            If serviceProviders.ContainsKey(key) Then
                serviceProviders.Remove(key)
            End If
        Finally
            ThreadSafeAccessor.ReturnAccess(dataAccessToken)
        End Try
    End Sub

    ''' <summary>
    ''' The shared constructor runs before the first shared member is used, so the dictionary exists
    ''' before any Get, Add or Remove.
    ''' </summary>
    Shared Sub New()
        dataAccessToken = 0
        serviceProviders = New Dictionary(Of String, IServiceProvider)()
    End Sub
End Class

Public Class CVVideoBinding
    Public Property VideoTitle As String = String.Empty
    Public Property VideoObj() As CvdbRecord = Nothing
    ''' <summary>
    ''' New bindings start as ReadyForMerge.
    ''' </summary>
    Public Property MergeStatus() As MergeStates = MergeStates.ReadyForMerge
    Public Property NumberOfFailures As Integer = 0
    Public Property TranscodeIndex As Integer = 0
    ''' <summary>
    ''' HasError reports an error for this binding whenever an icon is set.
    ''' </summary>
    Public Property errorIcon As Image = Nothing

    ''' <summary>
    ''' New bindings are selected by default.
    ''' </summary>
    Public Property Selected As Boolean = True

    Public Property FullPathToTranscodeLog As String = Nothing

    Public Sub New()
    End Sub

    Public Sub New(ByVal vt As String, ByVal vr As CvdbRecord)
        VideoTitle = vt
        VideoObj = vr
    End Sub

    ''' <summary>
    ''' Writes four fields on CRLF-separated lines, showing the record only by its ID.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sbr As New StringBuilder

        sbr.Append(String.Format("VideoTitle: {0}{1}", VideoTitle, vbCrLf))
        sbr.Append(String.Format("VideoObj: {0}{1}", VideoObj.ID, vbCrLf))
        sbr.Append(String.Format("MergeStatus: {0}{1}", MergeStatus.ToString(), vbCrLf))
        sbr.Append(String.Format("NumbreOfFailures: {0}", NumberOfFailures.ToString()))
        Return sbr.ToString()
    End Function

    Public Function HasError() As Boolean
        Return Not IsNothing(errorIcon)
    End Function

    ''' <summary>
    ''' Returns False when the path is Nothing, when the file is absent, or when the existence check
    ''' throws.
    ''' </summary>
    Public Function FoundTranscodeLog() As Boolean
        Try
            Return If(IsNothing(FullPathToTranscodeLog), False, If(File.Exists(FullPathToTranscodeLog), True, False))

        Catch ex As Exception

            Return False
        End Try
    End Function


End Class
