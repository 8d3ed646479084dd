' Records the installed version of the library server service in CV_Versions, adding a row only
' when the version differs from the latest one stored for that component. Record reads the
' service's executable path from the registry, loads its file version and reduces it to
' Major.Minor.Build. It then compares that with the Version of the component's row with the
' highest ID, and inserts a new dated row when there is no such row or the versions differ.
' Failures anywhere are logged, and the method simply returns.
Option Explicit On
Option Strict On

Imports Microsoft.Win32
Imports System.Data.OleDb

Friend Class ComponentVersionRecorder

#Region "Contants"

    Private Const SERVER_SERVICE_DESCRIPTION As String = "ElvaRia Library Server Service"
    Private Const LIBRARY_SERVICE_NAME As String = "ElvaRia Library Server"

    ' Registry related
    Private Const REG_SERVICE_CONTROL_SET As String = "SYSTEM\CurrentControlSet\Services"
    Private Const SERVICE_IMAGE_PATH As String = "ImagePath"

#End Region

    Public Sub New()

    End Sub

    Public Sub Record()
        RecordServerServiceVersionInfo()
    End Sub

    Private Sub RecordServerServiceVersionInfo()
        Try
            Dim dbConnMgr As New Database()
            Dim sVersionInfo As FileVersionInfo

            sVersionInfo = GetServerServiceFileVersionInfo()
            ' When the service is not registered or no file exists at its path, nothing is
            ' recorded.
            If sVersionInfo Is Nothing Then Exit Sub

            Using dbConn As OleDbConnection = dbConnMgr.GetConnection()
                Dim shouldAddVersionInfo As Boolean = False
                Dim versionLastId As Integer = 0
                Dim sqlString As String = Nothing
                Dim productVer As String = GetProductVersion(sVersionInfo)

                ' Check the version last id
                ' Favour using ID for comparison because the string can be in different formats
                '
                sqlString = "SELECT MAX(ID) FROM CV_Versions WHERE Component=?"

                Using mysStudioCmd As New OleDbCommand(sqlString, dbConn)
                    mysStudioCmd.Parameters.AddWithValue("@Component", If(sVersionInfo.InternalName, String.Empty))
                    ' Each command opens and closes the shared connection itself, so the
                    ' connection is closed between the three steps.
                    dbConn.Open()
                    Dim obj As Object = mysStudioCmd.ExecuteScalar()

                    ' With no rows for the component, MAX returns DBNull, whose text is empty.
                    ' TryParse then fails, versionLastId stays 0 and a new row is added.
                    If obj Is Nothing OrElse Not Integer.TryParse(obj.ToString(), versionLastId) Then
                        shouldAddVersionInfo = True
                    End If

                    dbConn.Close()
                End Using

                ' If not empty, get the version from the last ID and compare it with the gathered version
                '
                If versionLastId > 0 Then
                    sqlString = String.Format("SELECT Version FROM CV_Versions WHERE ID={0}", versionLastId)

                    Using mysStudioCmd As New OleDbCommand(sqlString, dbConn)
                        dbConn.Open()
                        Dim obj As Object = mysStudioCmd.ExecuteScalar()

                        ' Version exists, should check version to see if a new version is added
                        If obj Is Nothing OrElse TypeOf obj Is DBNull Then
                            shouldAddVersionInfo = True
                        ElseIf CStr(obj).Trim() <> productVer Then
                            shouldAddVersionInfo = True
                        End If

                        dbConn.Close()
                    End Using
                End If

                ' Add the new version info if required
                '
                If shouldAddVersionInfo Then
                    ' NOW() stamps the install date on the database side. The description is
                    ' always the fixed service description constant.
                    sqlString = "INSERT INTO CV_Versions(Component, Version, DateInstalled, Description) " _
                                & "VALUES(?, ?, NOW(), ?)"

                    Using Cmd As New OleDbCommand(sqlString, dbConn)
                        Cmd.Parameters.AddWithValue("@Component", If(sVersionInfo.InternalName, String.Empty))
                        Cmd.Parameters.AddWithValue("@Version", If(productVer, String.Empty))
                        Cmd.Parameters.AddWithValue("@Description", SERVER_SERVICE_DESCRIPTION)
                        dbConn.Open()
                        Cmd.ExecuteNonQuery()
                        dbConn.Close()
                    End Using
                End If
            End Using
        Catch ex As Exception
            ' Just Log
            ServerLog.Log(ex, "Error occurs while attempting to save ElvaRia Publisher Service version info into database")
        End Try
    End Sub

    Private Function GetServerServiceFileVersionInfo() As FileVersionInfo
        Dim ver As FileVersionInfo = Nothing

        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(String.Format("{0}\{1}", REG_SERVICE_CONTROL_SET, LIBRARY_SERVICE_NAME), False)
            If Not regKey Is Nothing Then
                Dim servicePath As String = CStr(regKey.GetValue(SERVICE_IMAGE_PATH, String.Empty))
                If Not String.IsNullOrEmpty(servicePath) Then
                    ' Only quotes at the two ends are removed, so a quoted path such as
                    ' "C:\svc\a.exe" becomes a plain path that File.Exists can test.
                    servicePath = servicePath.Trim(ControlChars.Quote)
                End If

                ' File.Exists returns False for an empty path, so a missing ImagePath value yields
                ' Nothing.
                If IO.File.Exists(servicePath) Then
                    ver = FileVersionInfo.GetVersionInfo(servicePath)
                End If
            End If
        End Using

        Return ver
    End Function

    Private Function GetProductVersion(ByVal serverServiceVersionInfo As FileVersionInfo) As String
        Dim defaultProductVersion As String = String.Format("{0}.{1}.{2}", serverServiceVersionInfo.ProductMajorPart, serverServiceVersionInfo.ProductMinorPart, serverServiceVersionInfo.ProductBuildPart)

        Try
            Dim oldComps As New Version(serverServiceVersionInfo.ProductVersion)

            ' version format: Major.Minor.Build
            Return String.Format("{0}.{1}.{2}", oldComps.Major, oldComps.Minor, oldComps.Build)
        Catch ex As Exception
            ' Log
            ServerLog.Log(ex, "Fail to get the product version of ElvaRia Publisher Service")
        End Try

        Return defaultProductVersion
    End Function

End Class
